/*
 * Gives an observer an IDisposable that removes it from the shared list it was added to.
 */
using System;
using System.Collections.Generic;

namespace CalmeMex.Desktop.Client.Support
{
    /// <summary>
    /// Removes an observer from its observable's list when disposed.
    /// </summary>
    public class Unsubscriber<T> : IDisposable
    {
        private readonly List<IObserver<T>> _observers;
        private readonly IObserver<T> _observer;

        public Unsubscriber(List<IObserver<T>> observers, IObserver<T> observer)
        {
            _observers = observers;
            _observer = observer;
        }

        public void Dispose()
        {
            // List.Remove drops only the first match and returns false if the observer is absent,
            // so disposing twice changes nothing.
            _observers.Remove(_observer);
        }
    }
}
