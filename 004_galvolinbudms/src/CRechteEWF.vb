Imports talrevik.bu.intf
Imports galvolin.bu.dms.RAM
Imports galvolin.bu.intf

''' <summary>
''' Adds nothing to RAM.CRechteEWF; it makes that class available under galvolin.bu.dms.
''' </summary>
Public Class CRechteEWF
    Inherits RAM.CRechteEWF
    'there is nothing to to;
End Class
