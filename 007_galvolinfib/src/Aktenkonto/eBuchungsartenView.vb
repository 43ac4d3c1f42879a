' Booking-type view modes with implicit codes from bvAlle = 0 through bvSaldo = 7.
Namespace Aktenkonto
Public Enum eBuchungsartenView
    bvAlle
    bvAltY
    bvBuchenNurAkte
    bvBuchenFinanzkonto
    bvBuchenUmbuchen
    bvBuchenSplitt
    bvBuchenUmbuchenAuf
    bvSaldo
End Enum
End Namespace
