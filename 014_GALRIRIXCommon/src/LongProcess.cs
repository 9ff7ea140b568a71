/*
 * Defines the progress event arguments and an abstract base class for a long job run by Do. A
 * subclass reports its progress through the ProcessProgress_* methods and ProcessWarning_DoStop.
 * Each of these fills one reused argument object per kind, clamps the current item to the count
 * and raises ProgressEvent on the calling thread. The two _DoStop methods then read back the stop
 * and pause flags that handlers wrote into that same object. While paused they poll once a second,
 * and they return true when the job should end. Progress_log4net is a handler that logs info
 * messages at Info level and other progress kinds at Error level.
 */
using System;
using System.Threading;


namespace GALRIRIX.Common
{
	/// <summary>
	/// Handlers get the argument object itself and may set m_Stop and m_Pause on it. LongProcess
	/// reads those flags back after the event returns.
	/// </summary>
	public delegate void ProgressHandler (ProgressStopPauseEventArgs e);

	#region Progress_log4net
	public class Progress_log4net
	{
		public log4net.ILog m_Log;
		/// <summary>
		/// Bound to OnProgress; it must be added to a process's ProgressEvent before anything is
		/// logged.
		/// </summary>
		public ProgressHandler m_ProgressHandler;
		public Progress_log4net(log4net.ILog log)
		{
			m_Log =log;
			m_ProgressHandler = new ProgressHandler(this.OnProgress) ;
		}
		public Progress_log4net()
		{
			// The logger is named after the runtime type, so a subclass logs under its own name.
			m_Log = log4net.LogManager.GetLogger(this.GetType()) ;
			m_ProgressHandler = new ProgressHandler(this.OnProgress) ;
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
			// A bare ProgressStopPauseEventArgs, as raised during pause polls, has no message and
			// is ignored.
			ProgressEventArgs pea = e as ProgressEventArgs ;
			if (pea != null)
			{
				if (pea is InfoProgressEventArgs)
				{
					m_Log.Info(pea.MessageText);
				}
				else
				{
					// Start, finish, warning and error messages all go to the Error level.
					m_Log.Error(pea.MessageText);
				}
			}
			return ;
		}

	}
	#endregion	
	#region ProgressEventArgs
	/// <summary>
	/// Event arguments for Progress event
	/// </summary>
	public class ProgressEventArgs	: ProgressStopPauseEventArgs
	{

		/// <summary>
		/// A count of 0 makes Percent report 0 instead of dividing by zero.
		/// </summary>
		public long m_CountItems;
		public long m_CurrentItem;
		public IMessageBuilder m_MessageBuilder;
		/// <summary>
		/// Constructor
		/// </summary>
		public ProgressEventArgs()
		{
		}

		/// <summary>
		/// Procent
		/// </summary>
		public int Percent
		{
			get 
			{
				if (m_CountItems == 0) return 0;
				// Computed in long before the cast, and the division truncates: 250 of 1000 gives
				// 25, and 999 of 1000 gives 99.
				return (int)(m_CurrentItem * 100 / m_CountItems) ;
			}
		}
		public string MessageText
		{
			get
			{
                if (m_MessageBuilder != null)
                {
                    return m_MessageBuilder.MessageText;
                }
				// A missing builder yields an empty string, never null.
				return "" ;
			}
		}
	}
	#endregion
	 
	#region StartProgressEventArgs
	/// <summary>
	/// This and the classes below carry no data; the kind of message is told only by its type,
	/// which handlers test with "is".
	/// </summary>
	public class StartProgressEventArgs: ProgressEventArgs  
	{

	}
	#endregion
	#region FinishProgressEventArgs
	public class FinishProgressEventArgs: ProgressEventArgs 
	{

	}
	#endregion
	#region ErrorProgressEventArgs
	public class ErrorProgressEventArgs: ProgressEventArgs 
	{

	}
	#endregion
	#region WarningProgressEventArgs
	/// <summary>
	/// Событие означающее прогресс.ошибку,предупреждение...
	/// </summary>
	public class WarningProgressEventArgs : ProgressEventArgs
	{

	}
	#endregion
	#region InfoProgressEventArgs
	public class InfoProgressEventArgs: ProgressEventArgs 
	{

	}
	#endregion

	#region LongProcess
	/// <summary>
	/// Базовый класс для длительного процесса.
	/// Производные классы должны реализовывать 
	/// интерфейс ILongProcess
	/// </summary>
	public abstract class LongProcess	:ILongProcess
	{
		#region public class StartStopGC : IMessageBuilder
		/// <summary>
		/// Its text depends on m_Start at the moment it is read, so handlers must read MessageText
		/// during the event call.
		/// </summary>
		public class StartStopGC : IMessageBuilder
		{
			public bool m_Start;
			public string MessageText
			{
				get
				{
					if(m_Start)
                    {
                        return " @ Сборка мусора ...";
					}
					else
					{
						return " @ Сборка мусора завершена.";
					}
				}
			}
		}
		#endregion 

		/// <summary>
		/// Sets how many _DoStop calls pass between forced collections. It is the divisor of a
		/// modulo in HandleStopAndPause, so it must not be zero.
		/// </summary>
		public long m_CollectGarbageOnEachStepNumber=1000;

		/// <summary>
		/// There is one argument object per kind, reused for every call, so a handler must not keep
		/// one past the call: the next report overwrites its fields and flags.
		/// </summary>
		private InfoProgressEventArgs m_InfoProgressEventArgs_ = new InfoProgressEventArgs();
		private FinishProgressEventArgs m_FinishProgressEventArgs_ = new FinishProgressEventArgs();
		private ErrorProgressEventArgs m_ErrorProgressEventArgs_ = new ErrorProgressEventArgs();
		private WarningProgressEventArgs m_WarningProgressEventArgs_ = new WarningProgressEventArgs();
		private StartProgressEventArgs m_StartProgressEventArgs_ = new StartProgressEventArgs();
        private StartStopGC m_StartStopGC = new StartStopGC();
        private WarningProgressEventArgs m_WarningProgressEventArgs_GC = new WarningProgressEventArgs ();
		/// <summary>
		/// Counts _DoStop calls (both kinds) and is never reset.
		/// </summary>
		public long m_CurrentStepNumber;
		/// <summary>
		/// Raised during pause polls; it carries no counts, so handlers only exchange flags through
		/// it.
		/// </summary>
		private ProgressStopPauseEventArgs m_ProgressStopPauseEventArgs_ = new ProgressStopPauseEventArgs();
		protected LongProcess()
		{
		}
		public abstract void Do() ;

		public event ProgressHandler ProgressEvent;
		/// <summary>
		/// OnProgress
		/// </summary>
		/// <param name="e">Event args</param>
		public void OnProgress(ProgressStopPauseEventArgs e)
		{
			// With no subscriber, the reused object keeps whatever flags a handler last wrote.
			if (this.ProgressEvent != null) 
			{
				this.ProgressEvent(e);
			}
		}
		public bool ProcessProgress_DoStop(long count, long current, IMessageBuilder msgb)
		{
			this.m_InfoProgressEventArgs_.m_CountItems  = count;
			// Clamped so Percent stays at or below 100: current 1200 of count 1000 is reported as
			// 1000.
			this.m_InfoProgressEventArgs_.m_CurrentItem = current > count ? count: current;
			this.m_InfoProgressEventArgs_.m_MessageBuilder  = msgb ;
			this.OnProgress(m_InfoProgressEventArgs_);
			// The event is raised first so the flags read here are the ones the handlers just
			// wrote; true means the caller should end.
			return HandleStopAndPause(m_InfoProgressEventArgs_);
		}
		public void ProcessProgress_Finish(long count, long current, IMessageBuilder msgb)
		{
			this.m_FinishProgressEventArgs_.m_CountItems  = count;
			this.m_FinishProgressEventArgs_.m_CurrentItem = current > count ? count: current;
			this.m_FinishProgressEventArgs_.m_MessageBuilder  = msgb ;
			// Finish and error reports neither poll the flags nor advance the step counter.
			this.OnProgress(m_FinishProgressEventArgs_);
		}
		public void ProcessProgress_Error(long count, long current, IMessageBuilder msgb)
		{
			this.m_ErrorProgressEventArgs_.m_CountItems  = count;
			this.m_ErrorProgressEventArgs_.m_CurrentItem = current > count ? count: current;
			this.m_ErrorProgressEventArgs_.m_MessageBuilder  = msgb ;
			this.OnProgress(m_ErrorProgressEventArgs_);
		}
		public bool ProcessWarning_DoStop(long count, long current, IMessageBuilder msgb)
		{
			this.m_WarningProgressEventArgs_.m_CountItems  = count;
			this.m_WarningProgressEventArgs_.m_CurrentItem = current > count ? count: current;
			this.m_WarningProgressEventArgs_.m_MessageBuilder  = msgb ;
			this.OnProgress(m_WarningProgressEventArgs_);
			return HandleStopAndPause(m_WarningProgressEventArgs_);
		}
		public void ProcessProgress_Start(long count, IMessageBuilder msgb)
		{
			this.m_StartProgressEventArgs_.m_CountItems  = count;
			// A start report always shows item 0, so Percent is 0.
			this.m_StartProgressEventArgs_.m_CurrentItem = 0;
			this.m_StartProgressEventArgs_.m_MessageBuilder  = msgb ;
			OnProgress(m_StartProgressEventArgs_);
		}
		/// <summary>
		/// Дополнительные действия, которые можно возложить на вызываемый
		/// метод для того чтобы не увеличивать объём кода эаниматься этим.
		/// </summary>
		private void CollectGarbageWithNotice(ProgressEventArgs pea)
		{
			m_WarningProgressEventArgs_GC.m_CountItems = pea.m_CountItems;
			m_WarningProgressEventArgs_GC.m_CurrentItem = pea.m_CurrentItem;
			// Both notices share one builder; flipping m_Start between the two raises changes the
			// text they show.
			m_WarningProgressEventArgs_GC.m_MessageBuilder = m_StartStopGC ;
			m_StartStopGC.m_Start = true ;
			OnProgress(m_WarningProgressEventArgs_GC);
			// The collection blocks the worker thread.
			System.GC.Collect();
			m_StartStopGC.m_Start = false ;
			OnProgress(m_WarningProgressEventArgs_GC);
		}
		
		private bool HandleStopAndPause(ProgressStopPauseEventArgs ea)
		{
			ProgressEventArgs pea = ea as	ProgressEventArgs;
			if (pea != null)
			{
				// With the default of 1000, the 1000th, 2000th, ... calls collect garbage.
				this.m_CurrentStepNumber++;
				if (this.m_CurrentStepNumber % m_CollectGarbageOnEachStepNumber ==0)
				{
					this.CollectGarbageWithNotice(pea);
				}
			}
			// Stop is checked before pause, so a stop ends the job even while it is paused.
			if (ea.m_Stop) return true ;
			if (ea.m_Pause) 
			{
				do
				{
					System.Threading.Thread.Sleep(1000);
					// Pause is cleared before each poll, so it continues only if a handler sets it
					// again; the UI handler copies its own pause flag each time.
					m_ProgressStopPauseEventArgs_.m_Pause = false ;
					// This is read before and after the event is raised, so a stop set by a poll
					// is seen at once, even when the pause is not set again.
					if (m_ProgressStopPauseEventArgs_.m_Stop)
						return true ;
					OnProgress(m_ProgressStopPauseEventArgs_);
					if (m_ProgressStopPauseEventArgs_.m_Stop)
						return true ;
				} while(m_ProgressStopPauseEventArgs_.m_Pause) ;
			}
			// Neither stopped nor still paused: the caller carries on.
			return false ;
		}

		
	}

   
	#endregion

}
