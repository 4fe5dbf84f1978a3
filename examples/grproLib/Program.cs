using System;
using grproLib;

// Feeds a few records to a report through its FetchRecord event and prints each record's fields as
// BeforePostRecord sees them.
internal static class Program
{
    private static readonly string[][] Records =
    {
        new[] { "Apple", "3" },
        new[] { "Pear", "5" },
        new[] { "Plum", "8" },
    };

    private static void Main()
    {
        var report = new GridppReport("Name", "Quantity");
        var next = 0;
        report.Initialize += () => Console.WriteLine("Name\tQuantity");
        report.FetchRecord += () =>
        {
            report.FieldByName("Name").AsString = Records[next][0];
            report.FieldByName("Quantity").AsString = Records[next][1];
            next++;
        };
        report.BeforePostRecord += () =>
            Console.WriteLine(report.FieldByName("Name").AsString + "\t" + report.FieldByName("Quantity").AsString);
        report.Generate(Records.Length);
    }
}
