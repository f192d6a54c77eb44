using FOXDiag;
using ValraRaAPI;
using Xunit;

namespace ValraRa.Tests
{
    public class CMouseEventsTests
    {
        private static CMouseEvents TwoEvents()
        {
            CDiag objDiag = null;
            var objEvents = new CMouseEvents();
            objEvents.Add(new CMouseEvent(ref objDiag, CMouseHookAPI.genmMouseButtonEvent.None, 10, 20), "first");
            objEvents.Add(new CMouseEvent(ref objDiag, CMouseHookAPI.genmMouseButtonEvent.None, 30, 40), "second");
            return objEvents;
        }

        [Fact]
        public void EventsAreFoundByPositionKeyAndDefaultMember()
        {
            CMouseEvents objEvents = TwoEvents();
            Assert.Equal(2, objEvents.Count);
            Assert.Equal(30, objEvents[2].ScreenX);
            Assert.Equal(20, objEvents["first"].ScreenY);
            Assert.Same(objEvents[1], objEvents.get_Item(1));
            Assert.True(objEvents.get_ItemExistsByKey("second"));
            Assert.True(objEvents.get_ItemExistsByPosIndex(2));
        }

        [Fact]
        public void MissingPositionOrKeyReadsAsNull()
        {
            CMouseEvents objEvents = TwoEvents();
            Assert.Null(objEvents[3]);
            Assert.Null(objEvents[0]);
            Assert.Null(objEvents["third"]);
            Assert.Null(objEvents.get_Item(5));
            Assert.False(objEvents.get_ItemExistsByPosIndex(3));
        }

        [Fact]
        public void ClearEmptiesTheList()
        {
            CMouseEvents objEvents = TwoEvents();
            objEvents.Clear();
            Assert.Equal(0, objEvents.Count);
            Assert.False(objEvents.get_ItemExistsByKey("first"));
        }
    }
}
