/*
 * Marks the given program's full path with RUNASADMIN under the current user's
 * AppCompatFlags\Layers registry key from construction until Dispose, so Windows asks for
 * elevation whenever that file is launched. Dispose removes the value again. On systems older than
 * major version 6, both steps are skipped.
 */
using System;
using Microsoft.Win32;
using System.IO;
using System.Runtime.InteropServices;

internal class AppCompatibility : IDisposable
{
    private string key_;
   	private string filePath_;
   	private bool systemIsMinimumVista_;

	public AppCompatibility(string filePath)
	{
		systemIsMinimumVista_ = Environment.OSVersion.Version.Major >= 6;

		key_ = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers";
		// A relative path is expanded first, so the same file always maps to a single value name.
		filePath_ = Path.GetFullPath(filePath);

		EnablePCA();
	}

	private void DisablePCA()
	{
		RegistryKey key = null;
		
		if (systemIsMinimumVista_)
		{
			key = Registry.CurrentUser.CreateSubKey(key_);
			// The false argument means a missing value raises no exception.
			key.DeleteValue(filePath_, false);
			key.Close();
		}
	}

	private void EnablePCA()
	{
		RegistryKey key = null;
		
		if (systemIsMinimumVista_)
		{
			key = Registry.CurrentUser.CreateSubKey(key_);
			key.SetValue(filePath_, "RUNASADMIN");
			key.Close();
		}
	}

	#region IDisposable Members
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
        if (disposing)
        {
			DisablePCA();
        }
    }
    public void Dispose()
    {
        this.Dispose(true);
        GC.SuppressFinalize(this);
    }
    #endregion
 }
