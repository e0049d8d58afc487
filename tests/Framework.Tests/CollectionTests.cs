/*
 * Tests for the sequence and conversion extensions: distinct filters, list adds, swaps, slices and
 * groups, searches and counts, emptiness checks, ForEach and casts. Results are asserted as exact
 * sequences, so the order each extension keeps is part of what is checked.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Framework.Extension;
using Xunit;

namespace Framework.Tests
{
    public class CollectionTests
    {
        [Fact]
        public void DistinctWithAnEqualsDropsRepeats()
        {
            var items = new[] { "a", "A", "b" };

            // Each overload keeps the first of the equal items, so a stays and A is dropped.
            Assert.Equal(new[] { "a", "b" }, items.Distinct((x, y) => string.Equals(x, y, StringComparison.OrdinalIgnoreCase)));
            Assert.Equal(new[] { "a", "b" }, items.Distinct(s => s.ToLowerInvariant()));
            // The key picks the bucket and the equality decides within it; x[0] % 32 maps both a
            // (97) and A (65) to 1.
            Assert.Equal(new[] { "a", "b" }, items.Distinct((x, y) => x.Length == y.Length && x[0] % 32 == y[0] % 32, s => s[0] % 32));
            // An equality that always says false still drops the second null, so nulls are matched
            // apart from the equality.
            Assert.Equal(new[] { "a", null }, new[] { "a", null, null }.Distinct((x, y) => false));
        }

        [Fact]
        public void AddRangeDistinctSkipsRepeatsAndExistingItems()
        {
            var list = new List<string> { "a" };
            // A is skipped because a is already in the list, and B as a repeat of b within the
            // range.
            list.AddRangeDistinct(new[] { "A", "b", "B", "c" }, StringComparer.OrdinalIgnoreCase);
            list.AddRanges(new[] { "d" });

            Assert.Equal(new[] { "a", "b", "c", "d" }, list);
        }

        [Fact]
        public void SwapExchangesTwoPositions()
        {
            var items = new[] { 0, 1, 2, 3, 4 };

            // The order of the two indexes does not matter: Swap(3, 1) exchanges the items at 1
            // and 3.
            Assert.Equal(new[] { 0, 3, 2, 1, 4 }, items.Swap(3, 1));
            Assert.Equal(items, items.Swap(2, 2));
            // An index past the end never comes, so the buffered items are lost.
            Assert.Equal(new[] { 0 }, items.Swap(1, 9));
        }

        [Fact]
        public void PartsOfASequence()
        {
            var items = new[] { 1, 2, 3, 4, 5 };

            Assert.Equal(new[] { 1, 2, 3 }, items.SkipLast(2));
            Assert.Equal(new[] { 4, 5 }, items.TakeLast(2));
            Assert.Empty(items.TakeLast(0));
            Assert.Throws<ArgumentOutOfRangeException>(() => items.SkipLast(-1).ToList());
            // Items are taken while the running sum stays under 6: 1 (sum 1), 2 (sum 3), then 3
            // would bring it to 6.
            Assert.Equal(new[] { 1, 2 }, items.TakeWhileAggregate(0, (sum, i) => sum + i, sum => sum < 6));
            // The last group is padded with default(int), 0.
            Assert.Equal(new[] { new[] { 1, 2 }, new[] { 3, 4 }, new[] { 5, 0 } }, items.GroupEvery(2));
            Assert.Throws<ArgumentOutOfRangeException>(() => items.GroupEvery(0).ToList());
            // StartWith and AddHead put an item in front, EndWith and AddTail after.
            Assert.Equal(new[] { 0, 9, 1, 2, 6, 7 }, new[] { 1, 2 }.StartWith(9).AddHead(0).EndWith(6).AddTail(7));
        }

        [Fact]
        public void SearchesAndCounts()
        {
            var items = new[] { "a", "b", "A", "b" };

            // The search starts at index 1, so the ignore-case match is the A at 2, not the a at
            // 0.
            Assert.Equal(2, items.IndexOf("A", 1, StringComparer.OrdinalIgnoreCase));
            Assert.Equal(1, items.IndexOf("b"));
            // A negative start gives -1 rather than throwing.
            Assert.Equal(-1, items.IndexOf("c", -5));
            Assert.Equal(3, items.LastIndexOf("b"));
            // Under ignore-case the last a-like item is the A at 2.
            Assert.Equal(2, items.LastIndexOf("a", StringComparer.OrdinalIgnoreCase));
            // Exactly four items are enough for ContainsAtLeast(4).
            Assert.True(items.ContainsAtLeast(4));
            Assert.False(items.ContainsAtLeast(5));
            // A longer second sequence matches when each item of the first fits its partner; a
            // shorter one fails even under a predicate that is always true.
            Assert.True(items.SequenceMatch(new[] { 1, 1, 1, 1, 9 }, (s, n) => s.Length == n));
            Assert.False(items.SequenceMatch(new[] { 1 }, (s, n) => true));
        }

        [Fact]
        public void EmptinessChecks()
        {
            Assert.True(((int[])null).IsNullOrEmpty());
            Assert.False(new[] { 0 }.IsNullOrEmpty());
            // Nested nulls count as whitespace, so an array holding only nulls and an array of
            // nulls is empty, while a 1 is not.
            Assert.True(new object[] { null, new object[] { null } }.IsNullOrWhiteSpace());
            Assert.False(new object[] { null, 1 }.IsNullOrWhiteSpace());
        }

        [Fact]
        public void ForEachPassesIndexesAndRejectsNulls()
        {
            var seen = new List<string>();
            // The second argument is the item's zero-based index.
            new[] { "a", "b" }.ForEach((s, i) => seen.Add(s + i));
            var collection = new[] { 1, 2 }.ToBlockingCollection();

            Assert.Equal(new[] { "a0", "b1" }, seen);
            Assert.Equal(2, collection.Count);
            // A null source or a null action throws at once.
            Assert.Throws<ArgumentNullException>(() => ((int[])null).ForEach(i => { }));
            Assert.Throws<ArgumentNullException>(() => new[] { 1 }.ForEach((Action<int>)null));
        }

        [Fact]
        public void CastsAndConversions()
        {
            // The second argument's type picks the target type, so "5" becomes the int 5.
            Assert.Equal(5, "5".CastTo(0));
            Assert.Equal((int?)5, "5".ConvertTo<int?>());
            Assert.Null(((IConvertible)null).ConvertTo<int?>());
            // An int casts to an enum by value, 1 to Monday.
            Assert.Equal(DayOfWeek.Monday, 1.CastTo(DayOfWeek.Sunday));
            // A nullable target converts to its underlying type, here an enum by name.
            Assert.Equal((DayOfWeek?)DayOfWeek.Friday, "Friday".ConvertTo<DayOfWeek?>());
            // A type with no conversion from string throws InvalidCastException.
            Assert.Throws<InvalidCastException>(() => "5".ConvertTo<List<int>>());
            Assert.Throws<InvalidCastException>(() => new object().CastTo(""));
            Assert.Equal(new[] { "x" }, new object[] { "x" }.CastEachTo(""));
            Assert.Equal(DayOfWeek.Monday, "Monday".ToEnum<DayOfWeek>());
            // Lower-case monday does not match a name, so the given default Sunday comes back.
            Assert.Equal(DayOfWeek.Sunday, "monday".ToEnum(DayOfWeek.Sunday));
        }
    }
}
