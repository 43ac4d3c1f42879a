' ErvVersand is COM-visible under a fixed Guid and only forwards its two constructors to
' clsErvVersand, so all behaviour comes from that base class. AutoDispatch exposes it to COM
' clients through IDispatch late binding only, and changing the Guid breaks clients that
' registered it.
Imports talrevik.business.tvp.messagecreator
Imports System.Security.Cryptography
Imports Selvolio.Office.Controls
Imports talrevik.business.tvp.frmdialog
Imports System.Xml.Serialization
Imports talrevik.bu.dms.Interfaces.DocExchange
Imports siCrypt
Imports talrevik.synch.ravarsapp

Namespace versand

<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("12ae2747-1385-48af-939e-cecf7a7689bc")>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch)>
Public Class ErvVersand
    Inherits clsErvVersand
#Region "Deklarationen Deklarationen Deklarationen Deklarationen Deklarationen Deklarationen Deklarationen Deklarationen Deklarationen "
#End Region

#Region "Constructors Constructors Constructors Constructors Constructors Constructors Constructors Constructors Constructors "
    ''' <summary>
    ''' COM activation always uses this parameterless constructor, so the MandantID and UserID
    ''' overload can be called only from .NET code.
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub

    Sub New(lMandantID As Long, lUserID As Long)
        MyBase.New(lMandantID, lUserID)
    End Sub

#End Region

#Region "Eigenschaftswerte Eigenschaftswerte Eigenschaftswerte Eigenschaftswerte Eigenschaftswerte Eigenschaftswerte Eigenschaftswerte "
#End Region

#Region "Methoden Methoden Methoden Methoden Methoden Methoden Methoden Methoden Methoden Methoden Methoden Methoden Methoden "

#End Region

End Class
End Namespace
