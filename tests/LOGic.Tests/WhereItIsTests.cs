/*
 * Tests WhereItIs: great-circle distance and bearing from a home point, cardinal names in 8 and 16
 * sectors, the destination reached along a bearing, and the reverse bearing.
 */
using System;
using LANNONOR.LOGic;
using Xunit;

namespace LOGic.Tests
{
    public class WhereItIsTests
    {
        [Fact]
        public void DistanceBearingAndDestination()
        {
            // London to New York
            var w = new WhereItIs(51.5, -0.12);
            // London to New York expects about 5570 km at a bearing of about 288, which is W in 8
            // sectors and WNW in 16. Going that far along that bearing must land back near New
            // York.
            w.SetCoords(40.71, -74.0);
            Assert.InRange(w.DXKm, 5550, 5590);
            Assert.InRange(w.Bearing, 287, 289);
            Assert.Equal("W", w.Cardinal);
            Assert.Equal("WNW", w.Cardinal16);
            LatLon p = w.LatLonAtDestination(w.Bearing, w.DXKm);
            Assert.InRange(p.Lat, 40.6, 40.8);
            Assert.InRange(p.Lon, -74.1, -73.9);
        }

        [Fact]
        public void SameAndOppositePointsGiveADistance()
        {
            // Rounding takes the arc cosine's argument just past 1 and -1 here.
            var w = new WhereItIs(-74.6, 9.7);
            w.SetCoords(-74.6, 9.7);
            Assert.Equal(0, w.DXMiles);
            // The antipode (latitude negated, longitude moved by 180) lies half the circumference
            // away on a 3959-mile radius.
            w.SetCoords(74.6, -170.3);
            Assert.Equal(Math.PI * 3959.0, w.DXMiles, 6);
        }

        [Fact]
        public void CardinalWrapsNorthAndReverseBearingWraps()
        {
            // 350 falls in the north sector in both schemes, and 90 reverses to 270.
            var w = new WhereItIs { Bearing = 350 };
            Assert.Equal("N", w.Cardinal);
            Assert.Equal("N", w.Cardinal16);
            Assert.Equal(270, w.ReverseBearing(90));
        }
    }
}
