// Hosts the EChart ActiveX on a form: AxEChartControlExample <resource path> <chart>
using System;
using System.Windows.Forms;
using AxEChartControlLib;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        // Fewer than two arguments prints usage and exits with code 2 before any control is
        // created.
        if (args.Length < 2)
        {
            Console.WriteLine("Usage: AxEChartControlExample <resource path> <chart>");
            return 2;
        }
        var form = new Form { Text = "EChart", Width = 800, Height = 600 };
        var chart = new AxEChartControl();
        ((System.ComponentModel.ISupportInitialize)(chart)).BeginInit();
        chart.Dock = DockStyle.Fill;
        form.Controls.Add(chart);
        ((System.ComponentModel.ISupportInitialize)(chart)).EndInit();
        // The calls wait for Shown so the control has been created; before AttachInterfaces runs,
        // each wrapper member throws InvalidActiveXStateException.
        form.Shown += delegate
        {
            // A false result is only printed, so Main still returns 0.
            Console.WriteLine("SetResourcePath: " + chart.SetResourcePath(args[0]));
            Console.WriteLine("LoadPaperChart: " + chart.LoadPaperChart(args[1]));
        };
        Application.Run(form);
        return 0;
    }
}
