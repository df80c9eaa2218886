/*
 * Swaps the system-wide normal arrow cursor for the Windows Forms wait cursor when constructed,
 * and restores the system cursor set on Reset or Dispose. Used in a using block, it shows the wait
 * cursor for the length of that block. A flag bit in Module1 makes the cursor-id setup run only
 * once.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace ExpertLauncher
{
    public class SystemWaitCursor : IDisposable
    {
        private const uint INIT_FLAG = 1u;
        private const int OCR_NORMAL = 32512;
        private const uint SPI_SETCURSORS = 87u;

        /// <summary>
        /// Set to true only after the reload succeeds, so a failed Reset can be retried and a
        /// successful one is not repeated.
        /// </summary>
        bool resetted = false;

        public unsafe SystemWaitCursor()
        {
            
            if ((Module1.initFlags & INIT_FLAG) == 0u)
            {
                Module1.initFlags |= INIT_FLAG;
                bool initialized = false;
                    
                try
                {
                    Module1.cursorId = OCR_NORMAL;
                    initialized = true;
                }
                finally
                {
                    if (!initialized)
                    {
                        Module1.initFlags &= ~INIT_FLAG;
                    }
                }
            }

            // Passes a copy so the shared Cursors.WaitCursor handle itself is not handed to the
            // native call.
            IntPtr cursorCopy = Cursors.WaitCursor.CopyHandle();

            Module1.SetSystemCursor((HICON__*)cursorCopy.ToPointer(), (uint)OCR_NORMAL);
        }

        private void ResetCursor() 
        {
            Reset();
        }
        
        public unsafe void Reset()
        {
            if (!resetted) {
                // SPI_SETCURSORS reloads the system cursors, which undoes the swap. A zero return
                // leaves resetted false.
                resetted = (Module1.SystemParametersInfoW(SPI_SETCURSORS, 0u, 0, 0u) != 0);
            }
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Only explicit disposal restores the cursor.
            if (disposing) {
                ResetCursor();
            }
        }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
