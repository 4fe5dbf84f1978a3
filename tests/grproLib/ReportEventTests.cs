/*
 * Checks that, over two records, Initialize fires once first and each value FetchRecord stores in
 * the Name field is visible to the following BeforePostRecord handler.
 */
using System.Collections.Generic;
using grproLib;
using Xunit;

public class ReportEventTests
{
    [Fact]
    public void FieldsSetInFetchRecordAreReadInBeforePostRecord()
    {
        var report = new GridppReport("Name");
        var names = new Queue<string>(new[] { "a", "b" });
        var seen = new List<string>();
        report.Initialize += () => seen.Add("init");
        report.FetchRecord += () => report.FieldByName("Name").AsString = names.Dequeue();
        report.BeforePostRecord += () => seen.Add(report.FieldByName("Name").AsString);

        report.Generate(2);

        Assert.Equal(new[] { "init", "a", "b" }, seen);
    }
}
