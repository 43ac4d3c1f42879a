using Selvolio.Central.EVersand;
using Xunit;

namespace Tests.Cs
{
    /// <summary>028 E-Versand: the recipient of a dispatch (Adressat) with the channel read for its address
    /// (CommunicationChannel; the addresses used here have no delivery flags, so the channel is None).</summary>
    public partial class Part028Tests
    {
        private static Adressat Recipient(string kuerzel, string mail, string beaId, bool selected = true)
            => new Adressat(0, "Empfänger", "", kuerzel, "", mail, "", beaId, selected, "", "", "");

        [Fact]
        public void CourtWithBeaIdIsSentByBea()
        {
            Adressat court = Recipient("GE1", "", "DE.Justiz.1234");
            Assert.Equal(CommunicationChannel.ChannelType.None, court.Channel);
            Assert.Equal(("beA", true, true, true), (court.Versandweg, court.Bea, court.IsEnabled, court.IsSelected));
            Assert.Equal("...", court.LinkField);
        }

        [Fact]
        public void OnlyCourtCodesWithBeaIdTurnToBea()
        {
            Assert.True(Recipient("I2", "", "DE.Justiz.1").Bea);
            Assert.True(Recipient("VG1", "", "DE.Justiz.1").Bea);
            // A lone "I" or a letter after it is no court code; a court without a beA id keeps its route.
            Assert.False(Recipient("I", "", "DE.Justiz.1").Bea);
            Assert.False(Recipient("IM", "", "DE.Justiz.1").Bea);
            Assert.Equal(("nicht zugeordnet", false), (Recipient("GE1", "x@y.de", "").Versandweg, Recipient("GE1", "x@y.de", "").Bea));
        }

        [Fact]
        public void RecipientWithoutRouteIsDisabledAndUnselected()
        {
            Adressat none = Recipient("M1", "", "");
            Assert.Equal(("nicht zugeordnet", false, false), (none.Versandweg, none.IsEnabled, none.IsSelected));
            // A mail address alone keeps the recipient usable and the selection given.
            Adressat withMail = Recipient("M1", "m@x.de", "");
            Assert.Equal((true, true), (withMail.IsEnabled, withMail.IsSelected));
        }

        [Fact]
        public void AdditionalCourtMarkerIsClearedAndUsesBeaOnlyWithId()
        {
            Adressat withId = Recipient("ZUSATZGERICHT", "", "DE.Justiz.9");
            Assert.Equal(("", "beA", true), (withId.Beteiligtenkuerzel, withId.Versandweg, withId.Bea));
            Adressat withoutId = Recipient("ZUSATZGERICHT", "g@x.de", "");
            Assert.Equal(("", "nicht zugeordnet", false), (withoutId.Beteiligtenkuerzel, withoutId.Versandweg, withoutId.Bea));
        }
    }
}
