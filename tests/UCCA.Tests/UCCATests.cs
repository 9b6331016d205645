/*
 * Tests the filterable combo box's filtering as text is typed, and checks that FakeCommon raises
 * its device event with the packet it is given.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using UCClient;
using UCClient.Interfaces;
using Xunit;

namespace UCCA.Tests
{
    public class UCCATests
    {
        /// <summary>
        /// Exposes the protected OnTextUpdate, so a test can set Text and trigger the same handling
        /// that typing does.
        /// </summary>
        private class TypedComboBox : FilterableComboBox
        {
            public void Type(string text)
            {
                Text = text;
                OnTextUpdate(EventArgs.Empty);
            }
        }

        [Fact]
        public void ComboFiltersItemsAsTextIsTyped()
        {
            using (var form = new Form())
            {
                var combo = new TypedComboBox();
                form.Controls.Add(combo);
                form.CreateControl();
                combo.AddRange(new object[] { "Alice", "Bob", "Carol", "Alan" });

                // The expected lists fit a case-insensitive substring match: a matches Alice,
                // Carol and Alan; al drops Carol; b leaves only Bob.
                combo.Type("a");
                Assert.Equal(new object[] { "Alice", "Carol", "Alan" }, combo.Items.Cast<object>().ToArray());
                combo.Type("al");
                Assert.Equal(new object[] { "Alice", "Alan" }, combo.Items.Cast<object>().ToArray());
                combo.Type("b");
                Assert.Equal(new object[] { "Bob" }, combo.Items.Cast<object>().ToArray());
                // Empty text brings back all four items, and AllItems still holds all four.
                combo.Type("");
                Assert.Equal(4, combo.Items.Count);
                Assert.Equal(4, combo.AllItems.Count);
            }
        }

        [Fact]
        public void FakeCommonRaisesDeviceEvent()
        {
            // FakeCommon is not public, so it is created through its non-public constructor and
            // OnDeviceEvent is invoked by reflection; the handler must receive that very packet.
            Type fake = typeof(FilterableComboBox).Assembly.GetType("UCCA.FakeCommon");
            var device = (IDeviceTelephony)Activator.CreateInstance(fake, true);
            dbPacket received = null;
            device.DeviceEvent += p => received = p;
            var packet = new dbPacket("Event");
            fake.GetMethod("OnDeviceEvent").Invoke(device, new object[] { packet });
            Assert.Same(packet, received);
        }
    }
}
