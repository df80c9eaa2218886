namespace Interop.ObvaLin
{
    using System;
    using System.Runtime.InteropServices;

    // Enum declaration for enum AUDIT_TRAIL_UTILS_ERROR_CODES
    [Guid("4504382A-66A9-4082-9CD7-E183CA8E98DC")]
    public enum AUDIT_TRAIL_UTILS_ERROR_CODES
    {
        /* ----------------------------------------------------------------
		    * AUDIT_TRAIL_UTILS related errors
		    *--------------------------------------------------------------*/
        ERR_AUDIT_TRAIL_UTILS_FIRST_ERROR = unchecked((int)0x800408fd),	// Starting value for range of AUDIT_TRAIL_UTILS error codes.
        /// <summary>
        /// These are failure HRESULTs, with the severity bit set, so as int they are negative.
        /// unchecked is required because 0x800408fe exceeds int.MaxValue.
        /// </summary>
        ERR_AUDIT_TRAIL_UTILS_UNEXPECTED = unchecked((int)0x800408fe),	// An unexpected error has occurred.
        ERR_AUDIT_TRAIL_UTILS_NULL_POINTER = unchecked((int)0x800408ff),	// A null pointer has been passed to a method.
        ERR_AUDIT_TRAIL_UTILS_INVALID_CLIENT_ID = unchecked((int)0x80040900),	// Invalid client ID passed.
        ERR_AUDIT_TRAIL_UTILS_INVALID_XPATH_QUERY = unchecked((int)0x80040901),	// The XPath query given is not valid.
        ERR_AUDIT_TRAIL_UTILS_INVALID_XML_FILE = unchecked((int)0x80040902),	// XML Document could not be loaded; check the XML file.
        ERR_AUDIT_TRAIL_UTILS_INVALID_RESOURCE = unchecked((int)0x80040903),	// Resource ID was not found in the Audit Trail XML file.
        ERR_AUDIT_TRAIL_UTILS_INVALID_XML_FOR_XSLT = unchecked((int)0x80040904),	// XML not valid for transforming with XSLT.
        ERR_AUDIT_TRAIL_UTILS_NO_TRANSACTION_EXISTS = unchecked((int)0x80040905),	// No transactions exist.
        ERR_AUDIT_TRAIL_UTILS_NO_CHANGES_IN_SDAL = unchecked((int)0x80040906),	// No changes in SDAL.
        ERR_AUDIT_TRAIL_UTILS_NOT_INITIALIZED_WITH_SDAL = unchecked((int)0x80040907),	// Not initialized with SDAL.
        /// <summary>
        /// The range runs from 0x800408fd to 0x80040960 inclusive, which is 100 values; only the
        /// first eleven are assigned. All values are negative ints, so signed range checks keep
        /// this order.
        /// </summary>
        ERR_AUDIT_TRAIL_UTILS_LAST_ERROR = unchecked((int)0x80040960),	// Ending value for range of AUDIT_TRAIL_UTILS error codes.

    }
}
