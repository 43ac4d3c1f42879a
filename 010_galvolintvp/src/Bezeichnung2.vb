''' <summary>
''' Defines a second set of German role labels, here for company and register functions, with each
''' member bound by XmlEnum to the text that XmlSerializer writes and reads. Values are implicit
''' Integers counted from 0 in declaration order, so inserting a member shifts all that follow. Some
''' labels, such as "Geschäftsführer" and "Liquidator", also exist in Bezeichnung1 but carry
''' different numbers there, so the two enums are not interchangeable by cast.
''' </summary>
<System.Serializable()>
Public Enum Bezeichnung2

    ''' <summary>
    ''' Value 0, and so the member that an unassigned field of this type holds.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Abwickler")> Abwickler
    <System.Xml.Serialization.XmlEnum("Aufnehmende Gesellschaft")> Aufnehmende_Gesellschaft
    <System.Xml.Serialization.XmlEnum("Aufsichtsrat")> Aufsichtsrat
    <System.Xml.Serialization.XmlEnum("Besondere Vertreter")> Besondere_Vertreter
    <System.Xml.Serialization.XmlEnum("Betriebsleiter")> Betriebsleiter
    <System.Xml.Serialization.XmlEnum("Einreicher")> Einreicher
    <System.Xml.Serialization.XmlEnum("Geschäftsführende Direktor")> Geschäftsführende_Direktor
    ''' <summary>
    ''' Value 7 here, against 81 in Bezeichnung1 for the same label.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Geschäftsführer")> Geschäftsführer
    <System.Xml.Serialization.XmlEnum("Geschäftsleiter")> Geschäftsleiter
    <System.Xml.Serialization.XmlEnum("Gesellschafter")> Gesellschafter
    ''' <summary>
    ''' The label "Gesetzliche Vertreter ( BGB )" has spaces inside the brackets. Those spaces are
    ''' part of the text that must match on reading, while the identifier drops the brackets
    ''' entirely.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Gesetzliche Vertreter ( BGB )")> Gesetzliche_Vertreter_BGB
    <System.Xml.Serialization.XmlEnum("Gründer")> Gründer
    <System.Xml.Serialization.XmlEnum("Gründungsprüfer")> Gründungsprüfer
    <System.Xml.Serialization.XmlEnum("Hauptbevollmächtigte")> Hauptbevollmächtigte
    <System.Xml.Serialization.XmlEnum("Hauptniederlassung")> Hauptniederlassung
    <System.Xml.Serialization.XmlEnum("Inhaber")> Inhaber
    <System.Xml.Serialization.XmlEnum("Insolvenzverwalter")> Insolvenzverwalter
    <System.Xml.Serialization.XmlEnum("Kommanditist")> Kommanditist
    <System.Xml.Serialization.XmlEnum("Konkursverwalter")> Konkursverwalter
    <System.Xml.Serialization.XmlEnum("Liquidator")> Liquidator
    <System.Xml.Serialization.XmlEnum("Mitglied des Leitungsorgans")> Mitglied_des_Leitungsorgans
    <System.Xml.Serialization.XmlEnum("Mitglied EWIV")> Mitglied_EWIV
    <System.Xml.Serialization.XmlEnum("Nachgründungsprüfer")> Nachgründungsprüfer
    <System.Xml.Serialization.XmlEnum("Nachtragsabwickler")> Nachtragsabwickler
    <System.Xml.Serialization.XmlEnum("Nachtragsliquidator")> Nachtragsliquidator
    <System.Xml.Serialization.XmlEnum("Notgeschäftsführer")> Notgeschäftsführer
    <System.Xml.Serialization.XmlEnum("Notliquidator")> Notliquidator
    <System.Xml.Serialization.XmlEnum("Notvorstand")> Notvorstand
    <System.Xml.Serialization.XmlEnum("Notar")> Notar
    <System.Xml.Serialization.XmlEnum("Partner")> Partner
    ''' <summary>
    ''' Spaces map to underscores one for one here, so replacing underscores with spaces rebuilds
    ''' the serialised text for this label.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Persönlich haftende Gesellschafter")> Persönlich_haftende_Gesellschafter
    <System.Xml.Serialization.XmlEnum("Prokurist")> Prokurist
    <System.Xml.Serialization.XmlEnum("Rechtsnachfolger")> Rechtsnachfolger
    <System.Xml.Serialization.XmlEnum("Rechtsträger")> Rechtsträger
    <System.Xml.Serialization.XmlEnum("Registergericht")> Registergericht
    <System.Xml.Serialization.XmlEnum("Sacheinlagenprüfer")> Sacheinlagenprüfer
    <System.Xml.Serialization.XmlEnum("Sonstige Vertreter")> Sonstige_Vertreter
    <System.Xml.Serialization.XmlEnum("Ständige Vertreter")> Ständige_Vertreter
    <System.Xml.Serialization.XmlEnum("Testamentsvollstrecker")> Testamentsvollstrecker
    <System.Xml.Serialization.XmlEnum("Treuhänder")> Treuhänder
    <System.Xml.Serialization.XmlEnum("Übertragende Gesellschaft")> Übertragende_Gesellschaft
    <System.Xml.Serialization.XmlEnum("Vergleichsverwalter")> Vergleichsverwalter
    <System.Xml.Serialization.XmlEnum("Verwaltungsrat")> Verwaltungsrat
    <System.Xml.Serialization.XmlEnum("Vorläufige Insolvenzverwalter")> Vorläufige_Insolvenzverwalter
    <System.Xml.Serialization.XmlEnum("Vorstand")> Vorstand
    <System.Xml.Serialization.XmlEnum("Vorstandsvorsitzende")> Vorstandsvorsitzende
    ''' <summary>
    ''' Last member, value 46. Appending after it keeps existing numbers stable.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Zweigniederlassung")> Zweigniederlassung


End Enum
