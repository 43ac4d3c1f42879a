/*
 * Covers three helpers: the default phonetic key producer, an observable collection base class,
 * and event dispatch onto a named worker thread. A private Recorder subclass logs each add and
 * remove hook as a string, so the test can compare the exact sequence of notifications. The
 * dispatch test compares the thread name appended by the handler with and without a
 * SynchronizeInvoke target.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using talrevik.central.Core;
using talrevik.central.Core.Collections;
using Xunit;

namespace Tests.Cs
{
    public class Part014Tests
    {
        [Fact]
        public void PhoneticKeyFollowsCologneRules()
        {
            var phonetic = LibFactory.GetDefaultPhonetic();
            // M gives 6, the doubled L one 5 and R gives 7, while the vowels and the umlaut give
            // no digit.
            Assert.Equal("657", phonetic.GetKey("Müller"));
            // Spelling variants of one sound share a key.
            Assert.Equal(phonetic.GetKey("Meier"), phonetic.GetKey("Mayer"));
            // Equal digits apart by a vowel stay two; each word is coded on its own with its leading 0.
            Assert.Equal("66", phonetic.GetKey("NONNE"));
            // Hans: the initial A gives 0, H gives nothing, N gives 6 and S gives 8. In Schmidt, S
            // and C after S both give 8 and collapse into one 8; M gives 6, and D and T both give
            // 2 and collapse into one 2.
            Assert.Equal("068 862", phonetic.GetKey("Hans Schmidt"));
            // Initial C before H gives 4, PH gives 3.
            Assert.Equal("47823", phonetic.GetKey("Christoph"));
            // Null input gives an empty key rather than throwing.
            Assert.Equal("", phonetic.GetKey(null));
        }

        /// <summary>
        /// Each hook writes + or - with the item; OnItemsRemoved joins a batch with commas in the
        /// order the base class passes it.
        /// </summary>
        private class Recorder : ObjectCollectionBase<string>
        {
            public List<string> Log = new List<string>();
            public override void OnItemAdded(string item) { Log.Add("+" + item); }
            public override void OnItemRemoved(string item) { Log.Add("-" + item); }
            public override void OnItemsRemoved(IEnumerable<string> items) { Log.Add("-" + string.Join(",", items)); }
            protected override void OnDispose() { }
        }

        [Fact]
        public void CollectionReportsAddedAndRemovedItems()
        {
            var items = new Recorder();
            items.Add("Akte");
            // Insert at 0 puts Frist ahead of Akte, which is why the batch removal reports Frist
            // first.
            items.Insert(0, "Frist");
            // Removing an item that was never added returns false, yet the expected log holds
            // -Termin, so the removal hook runs even when nothing is removed.
            Assert.False(items.Remove("Termin"));
            // RemoveAll reports all items through the batch hook as one entry, not one call per
            // item.
            items.RemoveAll();
            Assert.Equal(new[] { "+Akte", "+Frist", "-Termin", "-Frist,Akte" }, items.Log);
            Assert.Empty(items);
            // Null items are refused with ArgumentNullException.
            Assert.Throws<ArgumentNullException>(() => items.Add(null));
        }

        [Fact]
        public void FireEventRunsHandlerOnSynchronizeInvokeThread()
        {
            // The handler appends the name of the thread it runs on, which tells where FireEvent
            // invoked it.
            Func<string, string> handler = text => text + "@" + Thread.CurrentThread.Name;
            using (var sync = new SynchronizeInvoke("worker"))
            {
                // With a SynchronizeInvoke target, the handler runs on the thread named worker and
                // its return value comes back to the caller.
                Assert.Equal("Akte@worker", EventHelper.FireEvent(sync, handler, "Akte"));
                // A null target runs the handler on the calling thread.
                Assert.Equal("Akte@" + Thread.CurrentThread.Name, EventHelper.FireEvent(null, handler, "Akte"));
            }
        }
    }
}
