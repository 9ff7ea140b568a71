/*
 * Progress panel that runs a LongProcess on its own thread and shows how it is going. OnProgress
 * is subscribed to the process's ProgressEvent, so it is called on the worker; it hands each call
 * to the window's thread with Invoke, which blocks the worker meanwhile. There it copies the
 * panel's pause and stop flags into the shared argument object, moves the bar and the time
 * estimate, and appends a timestamped line to the log. The buttons only set flags, which the
 * worker acts on at its next poll. The thread starts on Load, or inside SetProcess when the
 * control is built lazy, and Done runs on the worker after Do returns.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using System.Data ;
using System.IO ;

namespace GALRIRIX.Common
{
	public class UCProgress : System.Windows.Forms.UserControl
	{
		System.Windows.Forms.CheckBox cBoxShowInfo;
		private System.Windows.Forms.TextBox textBoxBeginDate;
		private System.Windows.Forms.TextBox textBoxFinishDate;
		private System.Windows.Forms.TextBox txtLogText;
		private System.Windows.Forms.TextBox textBoxTimeToFinish;
		private System.Windows.Forms.Label lblTimeToFinish;
		private System.Windows.Forms.Label lblFinish;
		private System.Windows.Forms.Label lblBegin;
		private System.Windows.Forms.Label lblPercents;
		private System.Windows.Forms.ProgressBar progressBar;
		
		/// <summary>
		/// m_Pause and m_Stop are set by the buttons and by closing, and read in OnProgress on the
		/// window's thread.
		/// </summary>
		private bool m_Pause;
		private bool m_Stop;
		/// <summary>
		/// Once set, OnProgress and Done no longer touch the controls, and no log line is written.
		/// </summary>
		private bool m_Closed;

		public bool ShowInfoMessages;
		private ProgressHandler m_ProgressHandler;

		private System.Threading.Thread m_Thread ;

		private LongProcess m_LongProcess ;

		private TimeForecaster m_TimeForecast_ ;

		private System.Windows.Forms.Button btnPause;
		private System.Windows.Forms.Button btnFinish;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnClose; 
						
		/// <summary>
		/// The distance from the control's right edge to the Stop button's designer slot;
		/// ShowCloseButton uses it to put that button back.
		/// </summary>
		private int m_dx_close;
		private bool m_isLazyProcess;

		/// <summary>
		/// Counts the lines appended; every 100th line rewrites the whole box.
		/// </summary>
		private int m_CountReFreshTextBoxControl;

        public event StopHandler m_StopEvent;
		public event StartHandler m_StartEvent;

		/// <summary>
		/// На малых экранчиках кнопка закрыть не помешает, показаться.
		/// Нужно добавить её отображение.
		/// Причём на столько, чтобы кнопка "Стоп" оставалась кнопкой "Стоп" 
		/// и на самом месте, как и было.
		/// </summary>
		public void ShowCloseButton ()
		{
			this.btnClose.Visible = true ;
			int curr_dx = this.Size.Width-m_dx_close ;
			// With the designer layout (width 502, Stop at 296, Close at 396), m_dx_close is 206
			// and curr_dx is 296. The constructor has moved Stop to 396, so delta_x is 100, Pause
			// goes back to 196 and Stop to 296.
			int delta_x = this.btnClose.Location.X-curr_dx;
			// передвинуть обратно кнопки "СТОП"
			this.btnPause.Location = new Point (
				this.btnPause.Location.X-delta_x,this.btnPause.Location.Y ) ;
			this.btnFinish.Location = new Point(
				curr_dx,this.btnFinish.Location.Y);
		}
		public UCProgress () : this (false) 
		{
		}


		/// <summary>
		/// Чтобы в GUI информация об обработке не накладывалась, 
		/// работем через мутекс.
		/// </summary>
		System.Threading.Mutex m_mutex = new System.Threading.Mutex() ;
		System.Text.StringBuilder m_stringbuilder = new StringBuilder() ;
		/// <summary>
		/// When lazy, the handler is created and the thread started in SetProcess rather than at
		/// construction and Load.
		/// </summary>
		public UCProgress(bool isLazyProcess)
		{
			m_isLazyProcess = isLazyProcess;
			InitializeComponent();

			DateTime now = DateTime.Now;
			textBoxBeginDate.Text = now.ToLongTimeString();
			// The estimate counts time from when the control was built, not from when the thread
			// starts.
			m_TimeForecast_ = new TimeForecaster(now);
			if (!isLazyProcess)
				m_ProgressHandler = new ProgressHandler(OnProgress);
			btnClose.Visible = false;
			m_dx_close = this.Size.Width - btnFinish.Location.X ; 
			// With no close button shown, both buttons move right by one slot (100 with the
			// designer layout) to take its place.
			int delta_x = this.btnClose.Location.X-btnFinish.Location.X;
			// передвинуть "СТОП"
			this.btnPause.Location = new Point (
				this.btnPause.Location.X+delta_x,this.btnPause.Location.Y ) ;
			this.btnFinish.Location = new Point(
				this.btnFinish.Location.X+delta_x,this.btnFinish.Location.Y);

		}

		public void SetEnabledControl(bool isEnabled)
		{
			// One chained assignment gives the same value to all four controls.
			this.progressBar.Enabled = cBoxShowInfo.Enabled = 
				btnFinish.Enabled = btnPause.Enabled = isEnabled;
		}
		public void SetEnabledCloseButton(bool isEnabled)
		{
			this.btnClose.Enabled = isEnabled;
		}

		public void SetProcess(LongProcess process)
		{
			// Resetting the flags lets one control run another process; the log and the start time
			// are kept.
			m_Pause = m_Stop = m_Closed = false;
			btnPause.Text = "Приостановить";
			btnPause.Enabled = true;

            if (this.m_isLazyProcess)
				m_ProgressHandler = new ProgressHandler(OnProgress);
			

			this.m_LongProcess = process;
			// Отцепимся от потребителя события
			m_LongProcess.ProgressEvent -= this.m_ProgressHandler;
			// и подключимся к потребителю
			m_LongProcess.ProgressEvent += this.m_ProgressHandler;
			// A lazy control starts the worker right away, even before it is shown.
			if (this.m_isLazyProcess)
				StartProcess();
		}
		public static UCProgress CreateWithCloseButton ()
		{
			UCProgress ucp = new UCProgress ();
			ucp.ShowCloseButton();
			return ucp ;

		}


		void TimeForecast (long items_processed, long items_willprocess)
		{
			if (this.InvokeRequired)
			{
				TimeForecast_ @delegate = 
					new TimeForecast_(this.TimeForecast);
				this.Invoke (@delegate, 
					new Object [] {items_processed, items_willprocess});
				return ;
			}

			// Reads the results from the forecaster's fields; if the forecast threw, the previous
			// texts stay.
			this.m_TimeForecast_.TimeForecast(items_processed, items_willprocess);
			this.textBoxFinishDate.Text = this.m_TimeForecast_.m_TimeFinish.ToLongTimeString();
			this.textBoxTimeToFinish.Text = this.m_TimeForecast_.m_TimeToFinish.ToLongTimeString() ;
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.progressBar = new System.Windows.Forms.ProgressBar();
			this.txtLogText = new System.Windows.Forms.TextBox();
			this.lblPercents = new System.Windows.Forms.Label();
			this.btnPause = new System.Windows.Forms.Button();
			this.btnFinish = new System.Windows.Forms.Button();
			this.textBoxBeginDate = new System.Windows.Forms.TextBox();
			this.lblBegin = new System.Windows.Forms.Label();
			this.lblFinish = new System.Windows.Forms.Label();
			this.textBoxFinishDate = new System.Windows.Forms.TextBox();
			this.textBoxTimeToFinish = new System.Windows.Forms.TextBox();
			this.lblTimeToFinish = new System.Windows.Forms.Label();
			this.cBoxShowInfo = new System.Windows.Forms.CheckBox();
			this.btnSave = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// progressBar
			// 
			this.progressBar.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.progressBar.Location = new System.Drawing.Point(16, 42);
			this.progressBar.Name = "progressBar";
			this.progressBar.Size = new System.Drawing.Size(432, 23);
			this.progressBar.TabIndex = 0;
			// 
			// txtLogText
			// 
			this.txtLogText.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.txtLogText.Location = new System.Drawing.Point(16, 77);
			this.txtLogText.Multiline = true;
			this.txtLogText.Name = "txtLogText";
			this.txtLogText.ReadOnly = true;
			this.txtLogText.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.txtLogText.Size = new System.Drawing.Size(472, 42);
			this.txtLogText.TabIndex = 1;
			this.txtLogText.Text = "";
			this.txtLogText.WordWrap = false;
			// 
			// lblPercents
			// 
			this.lblPercents.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblPercents.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lblPercents.Location = new System.Drawing.Point(456, 46);
			this.lblPercents.Name = "lblPercents";
			this.lblPercents.Size = new System.Drawing.Size(32, 16);
			this.lblPercents.TabIndex = 4;
			this.lblPercents.Text = "0 %";
			this.lblPercents.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// btnPause
			// 
			this.btnPause.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnPause.Location = new System.Drawing.Point(196, 160);
			this.btnPause.Name = "btnPause";
			this.btnPause.Size = new System.Drawing.Size(92, 23);
			this.btnPause.TabIndex = 5;
			this.btnPause.Text = "Приостановить";
			this.btnPause.Click += new System.EventHandler(this.btnPause_Click);
			// 
			// btnFinish
			// 
			this.btnFinish.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnFinish.Enabled = false;
			this.btnFinish.Location = new System.Drawing.Point(296, 160);
			this.btnFinish.Name = "btnFinish";
			this.btnFinish.Size = new System.Drawing.Size(92, 23);
			this.btnFinish.TabIndex = 7;
			this.btnFinish.Text = "Завершить";
			this.btnFinish.Click += new System.EventHandler(this.btnFinish_Click);
			// 
			// textBoxBeginDate
			// 
			this.textBoxBeginDate.Location = new System.Drawing.Point(64, 12);
			this.textBoxBeginDate.Name = "textBoxBeginDate";
			this.textBoxBeginDate.ReadOnly = true;
			this.textBoxBeginDate.Size = new System.Drawing.Size(88, 20);
			this.textBoxBeginDate.TabIndex = 9;
			this.textBoxBeginDate.Text = "";
			// 
			// lblBegin
			// 
			this.lblBegin.Location = new System.Drawing.Point(16, 12);
			this.lblBegin.Name = "lblBegin";
			this.lblBegin.Size = new System.Drawing.Size(52, 20);
			this.lblBegin.TabIndex = 16;
			this.lblBegin.Text = "Начало:";
			this.lblBegin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblFinish
			// 
			this.lblFinish.Location = new System.Drawing.Point(163, 12);
			this.lblFinish.Name = "lblFinish";
			this.lblFinish.Size = new System.Drawing.Size(72, 20);
			this.lblFinish.TabIndex = 17;
			this.lblFinish.Text = "Окончание:";
			this.lblFinish.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBoxFinishDate
			// 
			this.textBoxFinishDate.Location = new System.Drawing.Point(228, 12);
			this.textBoxFinishDate.Name = "textBoxFinishDate";
			this.textBoxFinishDate.ReadOnly = true;
			this.textBoxFinishDate.Size = new System.Drawing.Size(88, 20);
			this.textBoxFinishDate.TabIndex = 18;
			this.textBoxFinishDate.Text = "";
			// 
			// textBoxTimeToFinish
			// 
			this.textBoxTimeToFinish.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.textBoxTimeToFinish.Location = new System.Drawing.Point(400, 12);
			this.textBoxTimeToFinish.Name = "textBoxTimeToFinish";
			this.textBoxTimeToFinish.ReadOnly = true;
			this.textBoxTimeToFinish.Size = new System.Drawing.Size(88, 20);
			this.textBoxTimeToFinish.TabIndex = 19;
			this.textBoxTimeToFinish.Text = "";
			// 
			// lblTimeToFinish
			// 
			this.lblTimeToFinish.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTimeToFinish.Location = new System.Drawing.Point(341, 12);
			this.lblTimeToFinish.Name = "lblTimeToFinish";
			this.lblTimeToFinish.Size = new System.Drawing.Size(61, 20);
			this.lblTimeToFinish.TabIndex = 20;
			this.lblTimeToFinish.Text = "Осталось:";
			this.lblTimeToFinish.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cBoxShowInfo
			// 
			this.cBoxShowInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.cBoxShowInfo.Checked = true;
			this.cBoxShowInfo.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cBoxShowInfo.Location = new System.Drawing.Point(16, 128);
			this.cBoxShowInfo.Name = "cBoxShowInfo";
			this.cBoxShowInfo.Size = new System.Drawing.Size(340, 24);
			this.cBoxShowInfo.TabIndex = 21;
			this.cBoxShowInfo.Text = "Показывать подробную информацию на каждый элемент";
			this.cBoxShowInfo.CheckedChanged += new System.EventHandler(this.cBoxShowInfo_CheckedChanged);
			// 
			// btnSave
			// 
			this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnSave.Location = new System.Drawing.Point(16, 160);
			this.btnSave.Name = "btnSave";
			this.btnSave.Size = new System.Drawing.Size(120, 23);
			this.btnSave.TabIndex = 22;
			this.btnSave.Text = "Сохранить журнал ..";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnClose
			// 
			this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnClose.Enabled = false;
			this.btnClose.Location = new System.Drawing.Point(396, 160);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(92, 23);
			this.btnClose.TabIndex = 23;
			this.btnClose.Text = "Закрыть";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// UCProgress
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(502, 192);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnSave);
			this.Controls.Add(this.cBoxShowInfo);
			this.Controls.Add(this.textBoxTimeToFinish);
			this.Controls.Add(this.textBoxFinishDate);
			this.Controls.Add(this.textBoxBeginDate);
			this.Controls.Add(this.txtLogText);
			this.Controls.Add(this.lblTimeToFinish);
			this.Controls.Add(this.lblFinish);
			this.Controls.Add(this.lblBegin);
			this.Controls.Add(this.btnFinish);
			this.Controls.Add(this.btnPause);
			this.Controls.Add(this.lblPercents);
			this.Controls.Add(this.progressBar);
			this.Name = "UCProgress";
			this.Size = new System.Drawing.Size(502, 192);
			this.Load += new System.EventHandler(this.UCProgress_Load);
			this.ResumeLayout(false);

		}

		/// <summary>
		/// The builder keeps the full log, and the Save button writes out the box's text. Runs on
		/// the window's thread, where AppendLog hands each line.
		/// </summary>
		void AppendLogInternal (System.Windows.Forms.TextBox txtLog, string message,  string prefix,  bool force_refresh)
		{
            // Checked while AppendLog holds the mutex, so a line is either written in full or not
            // at all once closing begins.
            if (!m_Closed)
            {
                DateTime currentdatetime = DateTime.Now;
                // The builder gets the same line as the box and keeps the full copy.
                m_stringbuilder.Append(currentdatetime.ToString());
                m_stringbuilder.Append(" -");
                m_stringbuilder.Append(prefix);
                m_stringbuilder.Append(" ");
                m_stringbuilder.Append(message);
                m_stringbuilder.Append("\r\n");
                try
                {
                    txtLog.AppendText(currentdatetime.ToString());
                    txtLog.AppendText(" -");
                    txtLog.AppendText(prefix);
                    txtLog.AppendText(" ");
                    txtLog.AppendText(message);
                    txtLog.AppendText("\r\n");

                    this.m_CountReFreshTextBoxControl ++ ;
                    if (this.m_CountReFreshTextBoxControl % 100 == 0 || force_refresh)
                    {
                        txtLog.Text = m_stringbuilder.ToString();
                    }
                    txtLog.Refresh();
                    // Moving the caret to the end keeps the newest line in view.
                    txtLog.Select(txtLog.TextLength, 0);
                    txtLog.ScrollToCaret();
                }
                catch(ObjectDisposedException oe)
                {
                    // Only a disposed TextBox after a stop is ignored; any other disposed object
                    // is thrown again.
                    if (oe.ObjectName != "TextBox" || !this.m_Stop)
                        throw oe ;
                }
            }

		}

        private void AppendLog (System.Windows.Forms.TextBox txtLog, string message, string prefix, 
			                           bool force_refresh)
		{
			// The mutex serialises log writes with closing, so m_Closed cannot change halfway
			// through appending a line. A write from the worker is handed to the window's thread
			// first, so the worker never waits for that thread while holding the mutex.
			if (this.InvokeRequired)
			{
				// Invoke blocks the worker until the window's thread has written the line.
				AppendLog_ @delegate = 
					new AppendLog_(this.AppendLog);
				this.Invoke (@delegate, 
					new Object [] {txtLog, message, prefix, force_refresh});
				return ;
			}
			// Without the mutex nothing is logged.
			if (this.m_mutex == null) return ;
			this.m_mutex.WaitOne() ;
			AppendLogInternal(txtLog,  message,  prefix,  force_refresh);
			this.m_mutex.ReleaseMutex() ;
		}
		/// <summary>
		/// These overloads fill in an empty prefix and no forced refresh. Those without a box use
		/// the panel's own log, and all of them end in the four-argument form.
		/// </summary>
		private void AppendLog (System.Windows.Forms.TextBox txtLog, string message, bool force_refresh)
		{
			AppendLog (txtLog, message, "", force_refresh);
		}
		private void AppendLog (System.Windows.Forms.TextBox txtLog, string message)
		{
			AppendLog (txtLog, message, false);
		}
		private void AppendLog (System.Windows.Forms.TextBox txtLog, string message, string  prefix)
		{
			AppendLog (txtLog, message, prefix, false);
		}
		
		private void AppendLog(string message)
		{
			this.AppendLog (this.txtLogText, message);
		}
		private void AppendLog(string message, string prefix)
		{
			this.AppendLog (this.txtLogText, message, prefix);
		}
		private void AppendLog(string message, bool force_refresh)
		{
			this.AppendLog (this.txtLogText, message, force_refresh);
		}
		private void AppendLog(string message, bool force_refresh , string  prefix)
		{
			this.AppendLog (this.txtLogText, message, prefix, force_refresh);
		}

		private void btnPause_Click(object sender, System.EventArgs e)
		{
			// The button toggles the pause. Finish is enabled only while paused, so the user must
			// pause before stopping early. The worker sees the pause at its next _DoStop call and
			// then polls once a second.
			if (!this.m_Pause)
			{
				this.AppendLog("Приостановлено (выполнено "+this.progressBar.Value+"%)", true);
                this.m_Pause = true;
				btnPause.Text="Возобновить";
				btnFinish.Enabled = true;
			}
			else
			{
                this.AppendLog("Возобновлено", true);
                this.m_Pause=false;
				btnPause.Text="Приостановить";
				btnFinish.Enabled = false;
			}
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			this.AppendLog("Закрыто (выполнено " + this.progressBar.Value + "%)", true);
			// Closing the parent form runs its Closing handler, which for FormProgress marks this
			// control closed.
			m_Stop = true ;
			this.btnPause.Enabled = false ;
			this.btnFinish.Enabled = false ;
			this.btnClose.Enabled = false ;
			this.ParentForm.Close();
		}

        private void ProcessStop()
		{
			// Close becomes available only once the process has ended.
			btnClose.Enabled = true ;
			if (this.m_StopEvent != null)
				this.m_StopEvent() ;
		}
        private void ProcessStart()
		{
			// Called from the worker in ThreadProc, so it is always handed to the window's thread.
			if (this.InvokeRequired)
			{
				StartHandler @delegate = 
					new StartHandler(this.ProcessStart);
				this.Invoke (@delegate);
				return ;
			}
			btnClose.Enabled = false ;
			if (this.m_StartEvent != null)
				this.m_StartEvent() ;
		}
		private void btnFinish_Click(object sender, System.EventArgs e)
		{
            int percent = this.progressBar.Value;
			
            string s = String.Format("Вы действительно желаете остановить процесс досрочно\r\n{0}{1}{2}",
				" (выполнено только ",
				percent,
				"% и после завершения процесс нельзя будет продолжить с того же места)");
			// The stop only happens when Alert.YesNo returns true.
			if (Alert.YesNo (this, s))
			{

                this.AppendLog ("Остановлено", true);
				// The worker reads this flag at its next progress call and Do then returns; Done
				// then raises Stop, once the worker has ended.
				m_Stop = true ;
				btnPause.Enabled = false ;
				btnFinish.Enabled = false ;
			}

		}
		void Done()
		{
			// A closed window is left alone: Invoke on it throws on the worker and ends the program.
			if (m_Closed) return;
			if (this.InvokeRequired)
			{
				Done_ @delegate = 
					new Done_(this.Done);
				this.Invoke (@delegate);
				return ;
			}
			
			btnPause.Enabled = false ;
			btnFinish.Enabled = false ;
            this.ProcessStop () ;
			// The " }}" prefix pairs with the " {{" logged at start.
			this.AppendLog ("Конец", true, " }}");
			// A process stopped early keeps the percent it reached.
			if (!m_Stop)
			{
				this.progressBar.Value=100;
				this.lblPercents.Text="100%";
			}
		}

		/// <summary>
		/// Runs on the worker thread in this order: start event, start line, Do, Done. An exception
		/// from Do skips Done.
		/// </summary>
		public void ThreadProc()
		{
			this.ProcessStart () ;
			this.AppendLog ("Запуск", true, " {{");
			this.m_LongProcess.Do();
			this.Done();
		}

		public void StartProcess()
		{
			// A new Thread is a foreground thread, so it keeps the program running until Do
			// returns.
			this.m_Thread = new System.Threading.Thread(new System.Threading.ThreadStart (ThreadProc));
			this.m_Thread.Start();
		}

		private void UCProgress_Load(object sender, System.EventArgs e)
		{
			// Setting Checked raises CheckedChanged only if the value changes, which logs the
			// mode.
			cBoxShowInfo.Checked = this.ShowInfoMessages ;
            if (!this.m_isLazyProcess)		
				StartProcess();
		}

        public void FormProgress_Closing(object sender, System.ComponentModel.CancelEventArgs ev )
		{
			if (this.m_mutex != null)
			{
				// Stop is raised first; taking the mutex then waits for any log write in progress
				// before m_Closed is set. The progress handler stays attached: it is what hands the
				// stop flag to the worker at its next poll.
				this.m_Stop = true ;
				// FormProgress calls this on the window's thread. Afterwards OnProgress sets the
				// stop flag without calling Invoke.
				this.m_mutex.WaitOne() ;
				m_Closed = true ;
				this.m_mutex.ReleaseMutex() ;
			}
		}

		private void cBoxShowInfo_CheckedChanged(object sender, System.EventArgs e)
		{
			// Applies at once: the next info message is shown or skipped accordingly.
			this.ShowInfoMessages= cBoxShowInfo.Checked;
            string s_info = ShowInfoMessages ? "Включен многословный режим." : "Выключен многословный режим." ;
			AppendLog (s_info, true, " !    ");
		}

		/// <summary>
		/// Обработка события Progress.
		/// В этом методе необходимо вывести сообщение.
		/// Может быть создано множество классов обработчиков событий
		/// этого типа.
		/// </summary>
		/// <param name="e">Параметры события.
		///  e.m_MessageBuilder для вывода сообщения.
		/// </param>
		public void OnProgress(ProgressStopPauseEventArgs e)
		{
			// Once the window is closed, the stop flag reaches the worker without it.
			if (m_Closed) { e.m_Stop = true; return; }
			// Invoke blocks the worker until this method has run on the window's thread, so the
			// flags set below are in place when HandleStopAndPause reads them.
			if (this.InvokeRequired)
			{
				OnProgress_ @delegate = 
					new OnProgress_(this.OnProgress);
				this.Invoke (@delegate, new Object [] {e});
				return ;
			}

            // These values are handed back to LongProcess.HandleStopAndPause on the worker thread through the
            // shared argument object.
            e.m_Pause = this.m_Pause;
            e.m_Stop = this.m_Stop;
			ProgressEventArgs pea = e as ProgressEventArgs ;
            // Checked again because closing runs on this thread and may have happened between the
            // first check and the Invoke.
            if (pea != null && !m_Closed)
            {
                int percent = pea.Percent;
                // The bar and label are only touched when the percent changes.
                if (percent != this.progressBar.Value)
                {
                    this.progressBar.Value = percent;
                    this.lblPercents.Text = String.Format ("{0}%", percent) ;
                }

                if (pea is InfoProgressEventArgs)
                {
                    // Info lines appear only in verbose mode; other kinds are always logged.
                    if (this.ShowInfoMessages)
                    {
                        AppendLog(pea.MessageText, "   ");
                    }
                }
                else
                {
                    // Start shows " { ", finish " } ", and warnings and errors " !!! ".
                    string prefix = pea is StartProgressEventArgs ? " { " :
                        pea is FinishProgressEventArgs ? " } " :
                            " !!! ";
                    AppendLog(pea.MessageText, prefix);
                }
                // Passes current+1 as done, so the divisor is never zero, and count-current as
                // remaining.
                this.TimeForecast(pea.m_CurrentItem +1, pea.m_CountItems-pea.m_CurrentItem  );
            }
		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			SaveFileDialog fileDialog = new SaveFileDialog();
			fileDialog.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"  ;
			// The default name is built from the current time, so repeated saves do not clash.
			string s_file = string.Format ("log-{0}.txt", System.DateTime.Now.ToString("dd-MM-yy.HH.mm.ss")) ;
			fileDialog.FileName = s_file ;
			fileDialog.RestoreDirectory = true;
			if(fileDialog.ShowDialog(this)== DialogResult.OK)
			{
				// Overwrites any existing file, using the system's default ANSI code page.
				StreamWriter sw = new StreamWriter (fileDialog.FileName,false,System.Text.Encoding.Default );
				try
				{
					sw.Write (this.txtLogText.Text) ;
				}
				finally
				{
					sw.Dispose() ;
				}
			}
		}

		/// <summary>
		/// Прогноз времени окончания процесса.
		/// </summary>
		private class TimeForecaster
		{
			public DateTime m_TimeStarted;
			public DateTime m_TimeFinish;
			public DateTime m_TimeToFinish;
			public TimeForecaster(DateTime TimeStarted)
			{
				m_TimeStarted = TimeStarted;
			}
			public void TimeForecast(long items_processed, long items_willprocess)
			{
				DateTime now = DateTime.Now;
				TimeSpan elapsed = now - m_TimeStarted;
				// Remaining time is the time per item so far times the items left: 25 done in 50 s
				// with 76 left gives 76 × 50 / 25 = 152 s.
				double seconds = items_willprocess * elapsed.TotalSeconds / items_processed;
				try
				{
					m_TimeFinish = now.AddSeconds(seconds);
					// Shown as a time of day after midnight, so 152 s reads as 00:02:32. An
					// out-of-range result throws and the last estimate stays.
					m_TimeToFinish = DateTime.MinValue.AddSeconds(seconds);
				}
				catch (Exception)
				{
					// прогноз пока невозможен
				}
			}
		}

		/// <summary>
		/// These private delegate types let each method pass itself to Invoke; StartHandler and
		/// StopHandler are public as the event types.
		/// </summary>
		private delegate void OnProgress_(ProgressStopPauseEventArgs e);
		private delegate void Done_();
		public delegate void StartHandler();
		public delegate void StopHandler();
		private delegate void TimeForecast_(long items_processed, long items_willprocess);
		private delegate void AppendLog_(System.Windows.Forms.TextBox txtLog, string message, string prefix, bool force_refresh);
	}
}
