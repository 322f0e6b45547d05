/*
 * Common base for view models that supplies property-change notification, a logger obtained at
 * construction, and a Dispose hook that derived classes extend by overriding OnDispose.
 */
namespace Evvedor.Ui.ViewModel
{
    using System;
    using System.ComponentModel;
    using Evvedor.Common.Logging;
    using Evvedor.Common.Logging.Impl;
    using Evvedor.Ui.Model;
    using Evvedor.Ui.Properties;

    public abstract class ViewModelBase : INotifyPropertyChanged, IDisposable
    {
        protected ILogger LogWriter;

        protected ViewModelBase()
        {
            this.LogWriter = Logger.Instance();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public virtual string DisplayName
        {
            get;
            protected set;
        }

        /// <summary>
        /// Nothing in this class sets it, so it reads false unless a derived class overrides the
        /// getter.
        /// </summary>
        protected virtual bool ThrowOnInvalidPropertyName
        {
            get;
            private set;
        }

        public void Dispose()
        {
            this.OnDispose();
        }

        /// <summary>
        /// Verifies the property name.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        [System.Diagnostics.Conditional("DEBUG")]
        [System.Diagnostics.DebuggerStepThrough]
        public void VerifyPropertyName(string propertyName)
        {
            // Because of the Conditional attribute, calls are dropped from builds without DEBUG
            // defined; an unknown name throws only when ThrowOnInvalidPropertyName is true,
            // otherwise the message is built and discarded.
            if (TypeDescriptor.GetProperties(this)[propertyName] == null)
            {
                String msg = String.Format(Resource.SAM_InvalidPropertyName, propertyName);

                if (this.ThrowOnInvalidPropertyName)
                {
                    throw new Exception(msg);
                }
            }
        }

        protected virtual void OnDispose()
        {
            // After Dispose the logger is null, so an override that still needs to log must do so
            // before calling this base method.
            this.LogWriter = null;
        }

        protected virtual void OnPropertyChanged(string propertyName)
        {
            // Copying the event to a local stops a handler removed on another thread, between the
            // null check and the call, from causing a NullReferenceException.
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                PropertyChangedEventArgs e = new PropertyChangedEventArgs(propertyName);
                handler(this, e);
            }
        }
    }
}
