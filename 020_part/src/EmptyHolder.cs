/*
 * Declares an empty sealed class with no members or behaviour.
 */
using System.Drawing.Imaging;
using AForge.Imaging;
using AForge.Imaging.Filters;

public sealed class EmptyHolder
{
}
