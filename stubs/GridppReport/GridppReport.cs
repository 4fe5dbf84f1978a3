// Stand-in for the Grid++Report engine, a COM component that is not on this machine: a report
// that holds its fields by name and, when asked to generate, raises Initialize once, then
// FetchRecord and BeforePostRecord for each record. A caller compiles it in beside grproLib.cs.
namespace grproLib
{
    using System.Collections.Generic;

    public class GridppReport
    {
        private readonly Dictionary<string, IGRField> fields = new Dictionary<string, IGRField>();

        public event _IGridppReportEvents_InitializeEventHandler Initialize;
        public event _IGridppReportEvents_FetchRecordEventHandler FetchRecord;
        public event _IGridppReportEvents_BeforePostRecordEventHandler BeforePostRecord;

        public GridppReport(params string[] fieldNames)
        {
            foreach (var name in fieldNames)
            {
                fields[name] = new Field { Name = name };
            }
        }

        public IGRField FieldByName(string name)
        {
            return fields[name];
        }

        public void Generate(int recordCount)
        {
            Initialize?.Invoke();
            for (var i = 0; i < recordCount; i++)
            {
                FetchRecord?.Invoke();
                BeforePostRecord?.Invoke();
            }
        }

        private class Field : IGRField
        {
            public string Name { get; set; }
            public string AsString { get; set; }
        }
    }
}
