using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Microsoft.CSharp;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]
namespace E.Tests
{
    public class LicenceTests
    {
        [Fact]
        public void LicenceModule_RefusesEveryQuestion()
        {
            using (Window w = new Window())
            {
                Assert.False(w.Form.Ck());
                Exception e = Assert.Throws<TargetInvocationException>(() => w.Form.ReadAll());
                Assert.IsType<InvalidOperationException>(e.InnerException);
                Assert.Null(w.Form.Set_WH(new double[] { 1, 2, 30, 40 }, 5, 6, 1));
                Assert.Equal(-1, w.Form.Paral(1));
                // Other sizes are clamped here, not in the module.
                Assert.Equal(new double[] { 5, 6, 5, 6 }, w.Form.Set_WH(new double[] { 1, 2, 30, 40 }, 5, 6, 0));
                // No connection (wininet, which Mono lacks, throws): the check's error box, no
                // update, and the announcement check gives up quietly.
                Assert.False(w.Form.Lian(false));
                w.Form.UpNews("1");
                Assert.Contains("wininet.dll", Assert.Single(w.Shown));
            }
        }

        /// <summary>
        /// The Load gate ends the process, so it runs in a process of its own: a small program
        /// that shows the window, answers the gate's message, and would end with 3 if the window
        /// ever came up.
        /// </summary>
        [Fact]
        public void LoadGate_EndsTheProgram()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            string exe = Path.Combine(dir, "Gate.exe");
            CompilerParameters p = new CompilerParameters(new[] { "System.dll", "System.Core.dll", "System.Windows.Forms.dll", Path.Combine(dir, "E.dll") }, exe);
            p.GenerateExecutable = true;
            CompilerResults r = new CSharpCodeProvider().CompileAssemblyFromSource(p, @"
using System; using System.Linq; using System.Windows.Forms;
static class Gate {
    static void Main() {
        Timer t = new Timer { Interval = 50 };
        t.Tick += delegate { foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToArray()) { Console.WriteLine(f.GetType().Name); f.DialogResult = DialogResult.OK; } };
        t.Start();
        E筋模板.MainForm m = new E筋模板.MainForm();
        m.Shown += delegate { Environment.Exit(3); };
        Application.Run(m);
    }
}");
            Assert.Empty(r.Errors);
            ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, RedirectStandardOutput = true, WorkingDirectory = dir };
            using (Process gate = Process.Start(start))
            {
                string said = gate.StandardOutput.ReadToEnd();
                Assert.True(gate.WaitForExit(60000));
                Assert.Equal(0, gate.ExitCode);
                Assert.Contains("MessageBoxForm", said);
            }
        }
    }
}
