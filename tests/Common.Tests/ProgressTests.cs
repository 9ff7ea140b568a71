using System;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using GALRIRIX.Common;
using Xunit;

namespace Common.Tests
{
	/// <summary>The progress window of a long process (FormProgress with its UCProgress).</summary>
	public class ProgressTests
	{
		private class StepsProcess : LongProcess
		{
			public const int Count = 100;
			public volatile int Steps;
			public volatile bool Ended;
			public Exception Error;
			public override void Do()
			{
				try
				{
					for (Steps = 0; Steps < Count; Steps++)
					{
						Thread.Sleep(50);
						if (ProcessProgress_DoStop(Count, Steps, null)) break;
					}
				}
				catch (Exception e) { Error = e; }
				finally { Ended = true; }
			}
		}

		private static void PumpUntil(Func<bool> done)
		{
			DateTime end = DateTime.Now.AddSeconds(20);
			while (!done() && DateTime.Now < end)
			{
				Application.DoEvents();
				Thread.Sleep(10);
			}
		}

		[Fact]
		public void ClosingTheProgressWindowStopsTheProcess()
		{
			StepsProcess process = new StepsProcess();
			FormProgress form = new FormProgress(process);
			form.Show();
			PumpUntil(() => process.Steps > 5);
			form.Close();
			PumpUntil(() => process.Ended);
			// The worker's last step after Do has returned.
			Thread.Sleep(200);
			Application.DoEvents();

			Assert.True(process.Ended);
			Assert.Null(process.Error);
			Assert.True(process.Steps < StepsProcess.Count, "the process ran all its steps after its window was closed");
		}

		[Fact]
		public void PausingWhileTheWorkerWritesToTheLogDoesNotHang()
		{
			StepsProcess process = new StepsProcess();
			bool paused = false;
			// The window lives on a thread of its own, so a hang fails the test instead of stopping it.
			Thread windowThread = new Thread(() =>
			{
				// As the import wizard does, the process is started once its page is shown.
				Form form = new Form();
				UCProgress progress = new UCProgress(true);
				form.Controls.Add(progress);
				form.Closing += progress.FormProgress_Closing;
				// The window's next step, a click on Pause, comes while the worker writes its first log line.
				progress.m_StartEvent += () => progress.BeginInvoke(new MethodInvoker(() =>
				{
					Thread.Sleep(500);
					((Button)progress.Controls.Find("btnPause", true)[0]).PerformClick();
					paused = true;
					form.Close();
				}));
				form.Show();
				progress.SetProcess(process);
				progress.StartProcess();
				PumpUntil(() => process.Ended);
			});
			windowThread.SetApartmentState(ApartmentState.STA);
			windowThread.IsBackground = true;
			windowThread.Start();

			Assert.True(windowThread.Join(30000) && paused, "pausing the process hung");
			Assert.True(process.Ended);
		}

		[Fact]
		public void StoppingEarlyTellsStopOnceAndKeepsThePercentReached()
		{
			StepsProcess process = new StepsProcess();
			Form form = new Form();
			UCProgress progress = new UCProgress(true);
			form.Controls.Add(progress);
			form.Closing += progress.FormProgress_Closing;
			int stops = 0;
			progress.m_StopEvent += () => stops++;
			form.Show();
			progress.SetProcess(process);
			PumpUntil(() => process.Steps > 5);
			((Button)progress.Controls.Find("btnPause", true)[0]).PerformClick();
			// The user confirms the early stop in the question box.
			using (System.Windows.Forms.Timer yes = new System.Windows.Forms.Timer { Interval = 200 })
			{
				yes.Tick += delegate
				{
					foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
						if (f.GetType().Name == "MessageBoxForm")
							f.Controls.OfType<Button>().First(b => b.Text == "Yes" || b.Text == "&Yes" || b.Text == "Да").PerformClick();
				};
				yes.Start();
				((Button)progress.Controls.Find("btnFinish", true)[0]).PerformClick();
			}
			PumpUntil(() => process.Ended && stops > 0);
			// The worker's Done after Do has returned.
			Thread.Sleep(200);
			Application.DoEvents();
			int percent = ((ProgressBar)progress.Controls.Find("progressBar", true)[0]).Value;
			form.Close();

			Assert.True(process.Steps < StepsProcess.Count);
			Assert.Equal(1, stops);
			Assert.True(percent < 100, "a stopped process is shown as done");
		}

		[Fact]
		public void TheFactorysCloseButtonIsNotCoveredByStop()
		{
			UCProgress progress = UCProgress.CreateWithCloseButton();
			Control stop = progress.Controls.Find("btnFinish", true)[0];
			Control close = progress.Controls.Find("btnClose", true)[0];
			Assert.False(stop.Bounds.IntersectsWith(close.Bounds), "Stop lies over Close");
		}
	}
}
