using System;

public sealed class KeyedGrid
{
    #region // variables

    // Char member and extracted value
    private char chr;
    private byte[,] mat;

    #endregion

    #region // subroutines

    // Link passed values to wrapper values
    public KeyedGrid(char ch, byte[,] val)
    {
        chr = ch;
        // The matrix is stored by reference, so later changes made by the caller show through
        // here.
        mat = val;
    }

    #endregion
}
