/*
 * Tests for the binding and control helpers: BindableBase change events, the control invoke
 * helpers, AddDataBinding, property names taken from expressions, SortableBindingList,
 * SyncBindingSource, the delegate Raise helpers and the control extensions that call user32. Tests
 * that need the UI thread create a control on the test thread and pump its messages with
 * Application.DoEvents while a worker task waits on that thread. CountingContext counts Send calls
 * and runs each callback at once, so a test can see which changes pass through a context.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Framework.Component;
using Framework.Extension;
using Framework.Helper;
using Framework.SystemEx;
using Xunit;

namespace Framework.Tests
{
    /// <summary>
    /// The sample bindable type: Name raises events on any change, and Age uses a custom equality
    /// that treats ages less than 1 apart as equal.
    /// </summary>
    public class Person : BindableBase
    {
        private string name;

        private int age;

        public string Name
        {
            get { return name; }
            set { SetProperty(ref name, value, () => Name); }
        }

        public int Age
        {
            get { return age; }
            // For ints, Math.Abs(a - b) < 1 holds only when they are equal, so setting 30 over 30
            // raises nothing.
            set { SetProperty(ref age, value, () => Age, (a, b) => Math.Abs(a - b) < 1); }
        }
    }

    public class BindingTests
    {
        /// <summary>
        /// Waits up to 10 seconds for a worker task while pumping messages, so a call marshaled to
        /// this thread can run; without the pump a synchronous Invoke from the worker would never
        /// finish.
        /// </summary>
        private static T PumpUntilDone<T>(Task<T> task)
        {
            var deadline = DateTime.UtcNow.AddSeconds(10);
            while (!task.IsCompleted && DateTime.UtcNow < deadline)
            {
                Application.DoEvents();
                Thread.Sleep(5);
            }
            // Fails with a message when the deadline passes, rather than blocking on Result.
            Assert.True(task.IsCompleted, "the UI thread never ran the call");
            return task.Result;
        }

        [Fact]
        public void InvokeIfRequiredRunsOnTheControlsThread()
        {
            using (var control = new Control())
            {
                // CreateControl makes the handle that InvokeIfRequired needs to marshal the call
                // to this thread.
                control.CreateControl();
                var uiThread = Thread.CurrentThread.ManagedThreadId;
                Func<int> threadId = () => Thread.CurrentThread.ManagedThreadId;

                // From a worker the call is marshaled, so the id returned is the UI thread's.
                var fromWorker = PumpUntilDone(Task.Run(() => control.InvokeIfRequired(threadId)));
                var queued = false;
                var posted = PumpUntilDone(Task.Run(() =>
                {
                    // BeginInvokeIfRequired only queues the action, so the flag is set by a later
                    // DoEvents in the loop below.
                    control.BeginInvokeIfRequired(new Action(() => queued = true));
                    return true;
                }));
                var deadline = DateTime.UtcNow.AddSeconds(10);
                while (!queued && DateTime.UtcNow < deadline)
                {
                    Application.DoEvents();
                }

                Assert.Equal(uiThread, fromWorker);
                Assert.True(posted && queued);
                // On the UI thread itself the call runs directly.
                Assert.Equal(uiThread, control.InvokeIfRequired(threadId));
            }
        }

        [Fact]
        public void InvokeWithoutAHandleSkipsOrRunsByKind()
        {
            using (var control = new Control())
            {
                Func<string> call = () => "ran";

                // With no handle this overload skips the call and returns null, while the overload
                // taking false and InvokeAllways both run it here.
                Assert.Null(control.InvokeIfRequired(call));
                Assert.Equal("ran", control.InvokeIfRequired(false, call));
                Assert.Equal("ran", control.InvokeAllways(call));
                // A null delegate gives null rather than throwing.
                Assert.Null(control.InvokeAllways(null));
                control.Dispose();
                // Once the control is disposed, even the overload taking false skips the call.
                Assert.Null(control.InvokeIfRequired(false, call));
            }
        }

        [Fact]
        public void AddDataBindingShowsTheSourceProperty()
        {
            using (var form = new Form())
            using (var box = new TextBox())
            {
                form.Controls.Add(box);
                form.CreateControl();
                var person = new Person { Name = "Ann" };
                // The binding ties the box's Text to the person's Name, and Ann shows at once.
                var binding = box.AddDataBinding(b => b.Text, person, p => p.Name);

                Assert.Equal("Text", binding.PropertyName);
                Assert.Equal("Ann", box.Text);
                // Binding the same property again gives a binding with an empty PropertyName and
                // adds nothing, so one binding remains.
                var broken = box.AddDataBinding(b => b.Text, person, p => p.Name);
                Assert.Equal(string.Empty, broken.PropertyName);
                Assert.Single(box.DataBindings);
            }
        }

        [Fact]
        public void SetPropertyRaisesChangingThenChangedOnlyOnAChange()
        {
            // Age 30 is set before the handlers are attached, so only the Name change is recorded.
            var person = new Person { Age = 30 };
            var events = new List<string>();
            person.PropertyChanging += (s, e) => events.Add("changing " + e.PropertyName + " " + ((Person)s).Name);
            person.PropertyChanged += (s, e) => events.Add("changed " + e.PropertyName + " " + ((Person)s).Name);
            person.Name = "Ann";
            person.Name = "Ann";
            person.Age = 30;

            // Changing fires while Name is still empty and changed after it is set; the second Ann
            // and the equal age raise nothing.
            Assert.Equal(new[] { "changing Name ", "changed Name Ann" }, events);
        }

        [Fact]
        public void ExpressionsNameOnlyProperties()
        {
            Func<int> notAMember = () => 1;

            Assert.Equal("Name", ExpressionExt.ExtractPropertyName<Func<Person, string>>(p => p.Name));
            // Returning int Age as object boxes it, a conversion rather than a member access, so
            // it is rejected.
            Assert.Throws<ArgumentException>(() => ExpressionExt.ExtractPropertyName<Func<Person, object>>(p => p.Age));
            // a.Length + 1 is arithmetic and string.Empty is a field, so neither names a property.
            Assert.Throws<ArgumentException>(() => ExpressionExt.ExtractProperty<Func<int[], int>>(a => a.Length + 1));
            Assert.Throws<ArgumentException>(() => ExpressionExt.ExtractProperty<Func<string>>(() => string.Empty));
            Assert.Throws<ArgumentNullException>(() => ExpressionExt.ExtractProperty<Func<int>>(null));
        }

        [Fact]
        public void SortableBindingListAddsAndSorts()
        {
            // ApplySort is an explicit IBindingList member, hence the casts; each sort raises one
            // Reset, counted only after the items are in.
            var list = new SortableBindingList<Person>();
            list.Add(new Person { Name = "b", Age = 2 });
            list.AddRange(new[] { new Person { Name = "C", Age = 3 }, new Person { Name = "a", Age = 1 } });
            var name = TypeDescriptor.GetProperties(typeof(Person))["Name"];
            var resets = 0;
            list.ListChanged += (s, e) => resets += e.ListChangedType == ListChangedType.Reset ? 1 : 0;

            ((IBindingList)list).ApplySort(name, ListSortDirection.Descending);
            // C comes before b, so names are not compared by ordinal code, where upper case sorts
            // before lower case.
            Assert.Equal(new[] { "C", "b", "a" }, new[] { list[0].Name, list[1].Name, list[2].Name });
            ((IBindingList)list).ApplySort(TypeDescriptor.GetProperties(typeof(Person))["Age"], ListSortDirection.Ascending);
            Assert.Equal(new[] { 1, 2, 3 }, new[] { list[0].Age, list[1].Age, list[2].Age });
            Assert.Equal(2, resets);
            // AddDistinct returns false for an item already in the list.
            Assert.False(list.AddDistinct(list[0]));
            list.RemoveAt(0);
            // After RemoveAt the list is b, C; the new item replaces b, and RemoveSort keeps z at
            // index 0.
            list[0] = new Person { Name = "z" };
            ((IBindingList)list).RemoveSort();
            Assert.False(((IBindingList)list).IsSorted);
            Assert.Equal("z", list[0].Name);
            list.Clear();
            Assert.Empty(list);
        }

        [Fact]
        public void SortableBindingListSortsWholeItemsWithItsComparer()
        {
            var list = new SortableBindingList<string>(StringComparer.OrdinalIgnoreCase) { "b", "C", "a" };
            // ApplySortCore is protected, so reflection calls it with no property, and the list
            // sorts whole items with the comparer given to its constructor.
            var sort = typeof(SortableBindingList<string>).GetMethod("ApplySortCore", BindingFlags.Instance | BindingFlags.NonPublic);
            sort.Invoke(list, new object[] { null, ListSortDirection.Descending });

            Assert.Equal(new[] { "C", "b", "a" }, list);
        }

        [Fact]
        public void SortableBindingListSendsChangesThroughItsContext()
        {
            // Add, set and remove each go through the context's Send, three in all.
            var context = new CountingContext();
            var list = new SortableBindingList<int> { SynchronizationContext = context };
            list.Add(1);
            list[0] = 2;
            list.RemoveAt(0);

            Assert.Same(context, list.SynchronizationContext);
            Assert.Equal(3, context.Sends);
        }

        [Fact]
        public void SyncBindingSourceRaisesListChangedThroughItsContext()
        {
            // The current context is swapped for a counting one and restored in finally, so other
            // tests keep theirs.
            var previous = SynchronizationContext.Current;
            var context = new CountingContext();
            SynchronizationContext.SetSynchronizationContext(context);
            try
            {
                // Made after the swap, the source picks up the counting context as its own.
                var source = new SyncBindingSource { DataSource = new List<string> { "a" } };
                var changes = 0;
                source.ListChanged += (s, e) => changes++;
                source.Add("b");

                Assert.Same(context, source.SynchronizationContext);
                Assert.Equal(1, changes);
                // Sends is checked only as at least one.
                Assert.True(context.Sends >= 1);
            }
            finally
            {
                SynchronizationContext.SetSynchronizationContext(previous);
            }
        }

        [Fact]
        public void RaiseSkipsNullHandlersAndPassesArguments()
        {
            var seen = new List<object>();
            EventHandler<DataEventArgs<int>> typed = null;
            // A null handler is skipped without throwing; once a handler is attached, it gets the
            // sender.
            typed.Raise(this, null);
            typed += (s, e) => seen.Add(s);
            typed.Raise(this, null);
            Action<int, int> pair = (a, b) => seen.Add(a + b);
            // Both arguments reach the delegate, so 1 and 2 add up to 3.
            pair.Raise(1, 2);
            ((Action)null).Raise();
            // RaiseAny calls a delegate of any type with the given arguments.
            new Action<string>(s => seen.Add(s)).RaiseAny("any");

            Assert.Equal(new object[] { this, 3, "any" }, seen);
            // An exception from the handler comes back wrapped in TargetInvocationException.
            Assert.Throws<TargetInvocationException>(() => new Action(() => throw new InvalidOperationException()).RaiseAny());
        }

        [Fact]
        public void AdjustFontSizeFindsTheLargestFittingSize()
        {
            using (var label = new Label { Width = 400, Text = "Hi" })
            using (var narrow = new Label { Width = 80, Text = "A much longer caption" })
            {
                // The short text in a 400-wide label reaches 24, while the long caption in an
                // 80-wide label must come out between 0.5 and 23.5.
                Assert.Equal(24f, label.AdjustFontSize(9f));
                var size = narrow.AdjustFontSize(9f);
                Assert.InRange(size, 0.5f, 23.5f);
                // A label with no text and a null control both return the size passed in.
                Assert.Equal(9f, new Label().AdjustFontSize(9f));
                Assert.Equal(9f, ((Control)null).AdjustFontSize(9f));
            }
        }

        [Fact]
        public void FreezePaintingCountsOnlyWhenItCanFreeze()
        {
            // The freeze itself is user32's WM_SETREDRAW; a control with no handle is not frozen.
            using (var control = new Control())
            {
                // Neither call creates a handle; only a null control throws.
                control.FreezePainting(true);
                control.FreezePainting(false);

                Assert.False(control.IsHandleCreated);
                Assert.Throws<ArgumentNullException>(() => ((Control)null).FreezePainting(true));
            }
        }

        [Fact]
        public void CueBannersAndBalloonTipsGoToUser32WithTheControlsHandle()
        {
            // SendMessage (and FindWindowEx for the combo box's edit child) are user32's, missing here
            // (DllNotFound or EntryPointNotFound): each call reaches them once the handle is made.
            using (var combo = new ComboBox())
            using (var text = new TextBox())
            {
                // ThrowsAny accepts both DllNotFoundException and EntryPointNotFoundException,
                // since each derives from TypeLoadException.
                Assert.ThrowsAny<TypeLoadException>(() => combo.SetCueBanner("cue"));
                Assert.True(combo.IsHandleCreated);
                Assert.ThrowsAny<TypeLoadException>(() => combo.ShowBalloonTip("text", "title", ToolTipIcon.Info));
                Assert.ThrowsAny<TypeLoadException>(() => text.SetCueBanner("cue"));
                Assert.ThrowsAny<TypeLoadException>(() => text.ShowBalloonTip("text", "title", ToolTipIcon.Warning));
                Assert.True(text.IsHandleCreated);
            }
        }

        /// <summary>
        /// Counts each Send and runs the callback on the calling thread, so the tests stay
        /// synchronous.
        /// </summary>
        private class CountingContext : SynchronizationContext
        {
            public int Sends;

            public override void Send(SendOrPostCallback d, object state)
            {
                Sends++;
                d(state);
            }
        }
    }
}
