using System.Runtime.InteropServices;

/// <summary>
/// The user32 cursor calls of SystemWaitCursor and the guard of its one-time setup.
/// </summary>
internal static class Module1
{
    internal static uint initFlags;
    internal static int cursorId;

    [DllImport("user32.dll")]
    internal static extern unsafe int SetSystemCursor(HICON__* hcur, uint id);

    // pvParam is unused by SPI_SETCURSORS, the only action called.
    [DllImport("user32.dll")]
    internal static extern int SystemParametersInfoW(uint uiAction, uint uiParam, uint pvParam, uint fWinIni);
}

/// <summary>
/// The native icon/cursor handle type, used only through pointers.
/// </summary>
internal struct HICON__
{
}
