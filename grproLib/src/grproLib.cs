/*
 * Declares COM interface and event delegate types for the grproLib component so managed code can
 * call it; the TypeIdentifier attribute lets the runtime match each type to another declaration
 * with the same identity. Warning 1591, about missing XML doc comments, is off here.
 */
#pragma warning disable 1591

namespace grproLib
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Base interface of the component's objects; only its GUID is needed here, no member of it is
    /// called.
    /// </summary>
    [TypeIdentifier()]
    [Guid("07120975-B963-4F85-9B4D-0AC979FEBB5D")]
    [ComImport()]
    public interface IGRObject
    {
    }
}

namespace grproLib
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid, not the name, identifies this interface to COM.
    /// </summary>
    [TypeIdentifier()]
    [Guid("04CEA260-DD00-4954-A81F-F0A201343CB9")]
    [ComImport()]
    public interface IGRField : IGRObject
    {
        /// <summary>
        /// Calls are dispatched by number, so both accessors keep DispId 1.
        /// </summary>
        [DispId(1)]
        string Name
        {
            [DispId(1)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Both accessors share DispId 12, and text crosses as a BSTR.
        /// </summary>
        [DispId(12)]
        string AsString
        {
            [DispId(12)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(12)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
    }
}

namespace grproLib
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The scope GUID and the full name together form the identity used for type matching.
    /// </summary>
    [TypeIdentifier("715cbe0f-4f50-46ef-b009-caced3a5c868", "grproLib._IGridppReportEvents_BeforePostRecordEventHandler")]
    public delegate void _IGridppReportEvents_BeforePostRecordEventHandler();
}

namespace grproLib
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Takes no arguments, so a handler receives no record data.
    /// </summary>
    [TypeIdentifier("715cbe0f-4f50-46ef-b009-caced3a5c868", "grproLib._IGridppReportEvents_FetchRecordEventHandler")]
    public delegate void _IGridppReportEvents_FetchRecordEventHandler();
}

namespace grproLib
{
    using System;
    using System.Runtime.InteropServices;

    [TypeIdentifier("715cbe0f-4f50-46ef-b009-caced3a5c868", "grproLib._IGridppReportEvents_InitializeEventHandler")]
    public delegate void _IGridppReportEvents_InitializeEventHandler();
}
