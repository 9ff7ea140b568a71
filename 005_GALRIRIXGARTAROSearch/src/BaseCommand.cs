/*
 * Wraps a WPF routed UI command with a visibility flag and change notification, and hands out a
 * CommandBinding wired to its own private handlers. When an element routes Executed, the virtual
 * Executed override runs and then ExecuteChanged fires. When it routes CanExecute, the virtual
 * CanExecute override decides, and CanExecuteEvaluated then receives the same event args.
 * Subclasses override these two virtuals. By default every call is allowed and executing does
 * nothing.
 */
using System;
using System.ComponentModel;
using System.Windows.Input;
using log4net;

namespace GALRIRIX.GARTARO.Search
{
    public class BaseCommand : RoutedUICommand, INotifyPropertyChanged
    {
        protected static ILog _log = LogManager.GetLogger(typeof(BaseCommand));

        protected int _accessLevel = 3;
        private bool visible = true;
        public bool IsVisible
        {
            get { return visible; }
            set
            {
                // The notification is raised on every set, even when the new value equals the old
                // one.
                visible = value;
                OnPropertyChanged("IsVisible");
            }
        }

        public BaseCommand() : base() { }
        public BaseCommand(string text, string name, Type OwnerType)
            : base(text, name, OwnerType) { }
        public BaseCommand(string text, string name, Type OwnerType, InputGestureCollection shortcuts)
            : base(text, name, OwnerType, shortcuts) { }

        #region INotifyPropertyChanged Implementation

        public virtual event PropertyChangedEventHandler PropertyChanged;

        #endregion //INotifyPropertyChanged Implementation
        
        /// <summary>
        /// Each get builds a new CommandBinding around this command and its two private handlers,
        /// so callers get a fresh object every time.
        /// </summary>
        public CommandBinding Binding
        {
            get
            {
                return new CommandBinding(this,
                                ExecutedRoutedEventHandler,
                                CanExecuteRoutedEventHandler);
            }
        }

        void ExecutedRoutedEventHandler(object sender, ExecutedRoutedEventArgs e)
        {
            Executed(sender, e);
            // ExecuteChanged fires only after the override returns normally. If Executed throws,
            // subscribers are not notified.
            OnExecuteChanged();
        }

        public virtual void Executed(object sender, ExecutedRoutedEventArgs e)
        {
        }

        /// <summary>
        /// CanExecuteEvaluated receives the same event args after the override has set CanExecute,
        /// so subscribers see the final decision and can change it.
        /// </summary>
        void CanExecuteRoutedEventHandler(object sender, CanExecuteRoutedEventArgs e)
        {
            CanExecute(sender, e);
            OnCanExecuteChanged(e);
        }

        public virtual void CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Overrides that never set CanExecute leave it at the event args' default of false,
            // which disables the command.
            e.CanExecute = true;
        }

        public event EventHandler ExecuteChanged;
        public event CanExecuteRoutedEventHandler CanExecuteEvaluated;

        private void OnExecuteChanged()
        {
            if (ExecuteChanged != null)
                ExecuteChanged(this, new EventArgs());
        }

        private void OnCanExecuteChanged(CanExecuteRoutedEventArgs e)
        {
            if (CanExecuteEvaluated != null)
                CanExecuteEvaluated(this, e);
        }

        protected void OnPropertyChanged(string name)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(name));
        }
    }

}
