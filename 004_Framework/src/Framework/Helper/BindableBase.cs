/*
 * Base class for objects that notify listeners before and after a property changes. Each instance
 * has its own event pair, and a static pair is shared by every subclass for static properties. A
 * setter calls SetProperty or SetPropertyStatic, which compares the old and new values, raises
 * Changing, assigns the value, then raises Changed. Property names are taken from lambdas such as
 * () => Name through ExtractPropertyName.
 */
using System;
using System.ComponentModel;
using System.Linq.Expressions;
using Framework.Extension;

namespace Framework.Helper
{
    [Serializable]
    public abstract class BindableBase : INotifyPropertyChanging, INotifyPropertyChanged
    {
        /// <summary>
        /// The attribute targets the event's backing field, so serialization skips the subscribers
        /// attached to the object.
        /// </summary>
        [field: NonSerializedAttribute()]
        public event PropertyChangedEventHandler PropertyChanged;
 
        [field: NonSerializedAttribute()]
        public event PropertyChangingEventHandler PropertyChanging;
 
        /// <summary>
        /// The static events are shared by every subclass, and their handlers receive a null
        /// sender.
        /// </summary>
        [field: NonSerializedAttribute()]
        public static event PropertyChangedEventHandler PropertyChangedStatic;
 
        [field: NonSerializedAttribute()]
        public static event PropertyChangingEventHandler PropertyChangingStatic;

        /// <summary>
        /// Returns false and raises nothing when the values are equal, using the supplied comparer
        /// or else object.Equals. Setting 5 over 5 returns false. Setting 6 over 5 raises Changing,
        /// stores 6, raises Changed and returns true. The storage argument is passed by ref, so the
        /// caller's backing field is updated.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        protected virtual bool SetProperty<T>(ref T storage, T value,
          Expression<Func<T>> propertyExpression,
          Func<T, T, bool> equals = null)
        {
            if (equals != null)
            {
                if (equals(storage, value))
                {
                    return false;
                }
            }
            else
            {
                if (object.Equals(storage, value))
                {
                    return false;
                }
            }
            // Changing is raised before the assignment, so its handlers can still read the old
            // value.
            OnPropertyChanging(propertyExpression.ExtractPropertyName());
            storage = value;
            OnPropertyChanged(propertyExpression.ExtractPropertyName());
            return true;
        }

        /// <summary>
        /// Static counterpart of SetProperty for static backing fields; it raises only the static
        /// events.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        protected static bool SetPropertyStatic<T>(ref T storage, T value,
            Expression<Func<T>> propertyExpression, Func<T, T, bool> equals = null)
        {
            if (equals != null)
            {
                if (equals(storage, value))
                {
                    return false;
                }
            }
            else
            {
                if (object.Equals(storage, value))
                {
                    return false;
                }
            }
            OnPropertyChangingStatic(propertyExpression.ExtractPropertyName());
            storage = value;
            OnPropertyChangedStatic(propertyExpression.ExtractPropertyName());
            return true;
        }

        /// <summary>
        /// Virtual, so a subclass can intercept notifications. SetProperty also routes through any
        /// override.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public virtual void OnPropertyChanging(string propertyName)
        {
            PropertyChanging.Raise(this, new PropertyChangingEventArgs(propertyName));
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static void OnPropertyChangingStatic(string propertyName)
        {
            PropertyChangingStatic.Raise(null, new PropertyChangingEventArgs(propertyName));
        }

        /// <summary>
        /// Lets code raise Changing for a property without going through SetProperty, naming the
        /// property with a lambda.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void OnPropertyChanging<T>(Expression<Func<T>> propertyExpression)
        {
            OnPropertyChanging(propertyExpression.ExtractPropertyName());
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static void OnPropertyChangingStatic<T>(Expression<Func<T>> propertyExpression)
        {
            OnPropertyChangingStatic(propertyExpression.ExtractPropertyName());
        }

        /// <summary>
        /// Virtual like OnPropertyChanging, and SetProperty calls it after the new value has been
        /// stored.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public virtual void OnPropertyChanged(string propertyName)
        {
            PropertyChanged.Raise(this, new PropertyChangedEventArgs(propertyName));
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static void OnPropertyChangedStatic(string propertyName)
        {
            PropertyChangedStatic.Raise(null, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Lets a setter notify for another property whose value depends on the one it changed.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void OnPropertyChanged<T>(Expression<Func<T>> propertyExpression)
        {
            OnPropertyChanged(propertyExpression.ExtractPropertyName());
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static void OnPropertyChangedStatic<T>(Expression<Func<T>> propertyExpression)
        {
            OnPropertyChangedStatic(propertyExpression.ExtractPropertyName());
        }
    }
}
