/*
 * Invokes the non-public static cc.Program.Main by reflection with three words on a dedicated STA
 * thread, which Clipboard requires. It then reads the clipboard there and expects the words joined
 * by spaces.
 */
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

public class ClipboardTests
{
    [Fact]
    public void MainPutsTheJoinedWordsOnTheClipboard()
    {
        string text = null;
        var main = Assembly.Load("cc").GetType("cc.Program").GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static);
        var t = new Thread(() =>
        {
            main.Invoke(null, new object[] { new[] { "hello", "big", "world" } });
            text = Clipboard.GetText();
        });
        t.SetApartmentState(ApartmentState.STA);
        t.Start();
        t.Join();
        Assert.Equal("hello big world", text);
    }
}
