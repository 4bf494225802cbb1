/*
 * Checks that a wrapper member called on a control never hosted on a form throws
 * InvalidActiveXStateException.
 */
using System.Windows.Forms;
using AxEChartControlLib;
using Xunit;

public class AxEChartControlTests
{
    [Fact]
    public void MemberCallWithoutActiveXThrowsInvalidActiveXState()
    {
        using (var control = new AxEChartControl())
        {
            Assert.Throws<AxHost.InvalidActiveXStateException>(() => control.LoadPaperChart("chart"));
        }
    }
}
