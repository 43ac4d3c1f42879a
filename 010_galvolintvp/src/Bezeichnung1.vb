''' <summary>
''' Defines German role and relationship labels for persons and bodies in a proceeding. Each member
''' is bound by XmlEnum to the exact text that XmlSerializer writes and expects when reading. XML
''' carries the label, not the identifier, so an identifier can be renamed without changing
''' serialised output, while editing a label changes the format. Members take implicit Integer
''' values counted from 0 in declaration order, and binary serialisation and integer casts see those
''' numbers, so inserting or reordering members shifts every later value. Reading XML whose text
''' matches no label makes deserialisation throw.
''' </summary>
<System.Serializable()>
Public Enum Bezeichnung1

    ''' <summary>
    ''' Value 0, so a field of this type that was never assigned holds this member, and
    ''' XmlSerializer writes "Abwesenheitspfleger" for it unless the containing type suppresses the
    ''' field.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Abwesenheitspfleger")> Abwesenheitspfleger
    ''' <summary>
    ''' Identifiers and labels may contain umlauts and ß. On reading, the label is compared exactly,
    ''' case and accents included, so a variant spelling or different case is not recognised.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Aliasidentität")> Aliasidentität
    ''' <summary>
    ''' Angeklagte is the third member and so equals 2. Adding a member above it would make it 3 and
    ''' change any stored binary or integer form.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Angeklagte")> Angeklagte
    <System.Xml.Serialization.XmlEnum("Angeschuldigte")> Angeschuldigte
    <System.Xml.Serialization.XmlEnum("Annehmende")> Annehmende
    <System.Xml.Serialization.XmlEnum("Anschlussberufungsbeklagte")> Anschlussberufungsbeklagte
    <System.Xml.Serialization.XmlEnum("Anschlussberufungskläger")> Anschlussberufungskläger
    <System.Xml.Serialization.XmlEnum("Anschlussbeschwerdeführer")> Anschlussbeschwerdeführer
    <System.Xml.Serialization.XmlEnum("Anschlussbeschwerdegegner")> Anschlussbeschwerdegegner
    <System.Xml.Serialization.XmlEnum("Anschlussrechtsbeschwerdeführer")> Anschlussrechtsbeschwerdeführer
    <System.Xml.Serialization.XmlEnum("Anschlussrechtsbeschwerdegegner")> Anschlussrechtsbeschwerdegegner
    <System.Xml.Serialization.XmlEnum("Anschlussrevisionsbeklagte")> Anschlussrevisionsbeklagte
    <System.Xml.Serialization.XmlEnum("Anschlussrevisionskläger")> Anschlussrevisionskläger
    <System.Xml.Serialization.XmlEnum("Antragsgegner")> Antragsgegner
    <System.Xml.Serialization.XmlEnum("Antragsteller")> Antragsteller
    <System.Xml.Serialization.XmlEnum("Anzeigeerstatter")> Anzeigeerstatter
    <System.Xml.Serialization.XmlEnum("Anzunehmende")> Anzunehmende
    <System.Xml.Serialization.XmlEnum("Arrestgläubiger")> Arrestgläubiger
    <System.Xml.Serialization.XmlEnum("Arrestschuldner")> Arrestschuldner
    <System.Xml.Serialization.XmlEnum("Aufsichtsbehörde")> Aufsichtsbehörde
    <System.Xml.Serialization.XmlEnum("Ausschlagende")> Ausschlagende
    <System.Xml.Serialization.XmlEnum("Beamter")> Beamter
    <System.Xml.Serialization.XmlEnum("Behörde")> Behörde
    <System.Xml.Serialization.XmlEnum("Beigeladene")> Beigeladene
    <System.Xml.Serialization.XmlEnum("Beistand")> Beistand
    <System.Xml.Serialization.XmlEnum("Bekannte")> Bekannte
    <System.Xml.Serialization.XmlEnum("Beklagte")> Beklagte
    <System.Xml.Serialization.XmlEnum("Berufungsbeklagte")> Berufungsbeklagte
    <System.Xml.Serialization.XmlEnum("Berufungskläger")> Berufungskläger
    <System.Xml.Serialization.XmlEnum("Beschuldigte")> Beschuldigte
    <System.Xml.Serialization.XmlEnum("Beschwerdeführer")> Beschwerdeführer
    <System.Xml.Serialization.XmlEnum("Beschwerdegegner")> Beschwerdegegner
    <System.Xml.Serialization.XmlEnum("Besucher")> Besucher
    <System.Xml.Serialization.XmlEnum("Beteiligte")> Beteiligte
    <System.Xml.Serialization.XmlEnum("Betreuer")> Betreuer
    <System.Xml.Serialization.XmlEnum("Betreute")> Betreute
    <System.Xml.Serialization.XmlEnum("Betreuungsbehörde")> Betreuungsbehörde
    <System.Xml.Serialization.XmlEnum("Betroffene")> Betroffene
    <System.Xml.Serialization.XmlEnum("Bevollmächtigte")> Bevollmächtigte
    <System.Xml.Serialization.XmlEnum("Bewährungshelfer")> Bewährungshelfer
    ''' <summary>
    ''' Where the label carries a bracketed feminine form, the identifier keeps only the first word.
    ''' Beweisanwalt (value 40) serialises as "Beweisanwalt(-anwältin)", while ToString and
    ''' [Enum].Parse use "Beweisanwalt", so turning label text into a member must go through the
    ''' labels, not Enum.Parse.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Beweisanwalt(-anwältin)")> Beweisanwalt
    ''' <summary>
    ''' Bruder covers the label "Bruder(Schwester)", so the same gap applies: text read from XML
    ''' here is not the member name.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Bruder(Schwester)")> Bruder
    <System.Xml.Serialization.XmlEnum("Bundeswehrdisziplinaranwalt(-anwältin)")> Bundeswehrdisziplinaranwalt
    <System.Xml.Serialization.XmlEnum("Bußgeldempfänger")> Bußgeldempfänger
    ''' <summary>
    ''' Cousin serialises as "Cousin(e)", with the bracket inside the word and no space, unlike the
    ''' spaced form used for "Sohn (Tochter)" further down.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Cousin(e)")> Cousin
    <System.Xml.Serialization.XmlEnum("Dienstvorgesetzte")> Dienstvorgesetzte
    <System.Xml.Serialization.XmlEnum("Dolmetscher")> Dolmetscher
    <System.Xml.Serialization.XmlEnum("Dritte")> Dritte
    <System.Xml.Serialization.XmlEnum("Drittschuldner")> Drittschuldner
    <System.Xml.Serialization.XmlEnum("Drittwiderbeklagte")> Drittwiderbeklagte
    <System.Xml.Serialization.XmlEnum("Drittwiderkläger")> Drittwiderkläger
    <System.Xml.Serialization.XmlEnum("Ehefrau")> Ehefrau
    <System.Xml.Serialization.XmlEnum("Ehemann")> Ehemann
    <System.Xml.Serialization.XmlEnum("Eigentümer")> Eigentümer
    ''' <summary>
    ''' Spaces in a label become single underscores in the identifier, so Eingetragene_Lebenspartner
    ''' (value 54) is written as "Eingetragene Lebenspartner". It is a separate member from
    ''' Lebenspartner (value 100), and neither label is read as the other.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Eingetragene Lebenspartner")> Eingetragene_Lebenspartner
    <System.Xml.Serialization.XmlEnum("Einleitungsbehörde")> Einleitungsbehörde
    <System.Xml.Serialization.XmlEnum("Eltern")> Eltern
    <System.Xml.Serialization.XmlEnum("Elternteil")> Elternteil
    <System.Xml.Serialization.XmlEnum("Enkel")> Enkel
    <System.Xml.Serialization.XmlEnum("Erbe(Erbin)")> Erbe
    ''' <summary>
    ''' ToString().Replace("_", " ") does not rebuild labels. For Erbe_ausschlagend it gives "Erbe
    ''' ausschlagend", but the serialised text is "Erbe(Erbin) (ausschlagend)". The three Erbe
    ''' members differ in XML only by their bracketed suffix.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Erbe(Erbin) (ausschlagend)")> Erbe_ausschlagend
    <System.Xml.Serialization.XmlEnum("Erbe(Erbin) (vorverstorben)")> Erbe_vorverstorben
    <System.Xml.Serialization.XmlEnum("Erblasser")> Erblasser
    <System.Xml.Serialization.XmlEnum("Ergänzungspfleger")> Ergänzungspfleger
    <System.Xml.Serialization.XmlEnum("Erinnerungsführer")> Erinnerungsführer
    <System.Xml.Serialization.XmlEnum("Erinnerungsgegner")> Erinnerungsgegner
    <System.Xml.Serialization.XmlEnum("Ersatzbetreuer")> Ersatzbetreuer
    <System.Xml.Serialization.XmlEnum("Ersteher")> Ersteher
    <System.Xml.Serialization.XmlEnum("Erwerber")> Erwerber
    ''' <summary>
    ''' Underscore-joined identifiers such as Frühere_Ehegatte keep the label's words in order, so
    ''' for this group replacing underscores with spaces yields the label. That does not hold for
    ''' labels with brackets or punctuation.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Frühere Ehegatte")> Frühere_Ehegatte
    <System.Xml.Serialization.XmlEnum("Frühere Beklagte")> Frühere_Beklagte
    <System.Xml.Serialization.XmlEnum("Frühere Beteiligter")> Frühere_Beteiligter
    <System.Xml.Serialization.XmlEnum("Frühere Gläubiger")> Frühere_Gläubiger
    <System.Xml.Serialization.XmlEnum("Frühere Kläger")> Frühere_Kläger
    <System.Xml.Serialization.XmlEnum("Frühere Soldat")> Frühere_Soldat
    <System.Xml.Serialization.XmlEnum("Gegenvormund")> Gegenvormund
    <System.Xml.Serialization.XmlEnum("Generalbundesanwalt")> Generalbundesanwalt
    <System.Xml.Serialization.XmlEnum("Gericht")> Gericht
    <System.Xml.Serialization.XmlEnum("Gerichtsvollzieher")> Gerichtsvollzieher
    <System.Xml.Serialization.XmlEnum("Geschädigte")> Geschädigte
    <System.Xml.Serialization.XmlEnum("Geschäftsführende Gesellschafter")> Geschäftsführende_Gesellschafter
    ''' <summary>
    ''' The label "Geschäftsführer" also occurs in Bezeichnung2 with a different number: 81 here, 7
    ''' there. Casting between the two enums through Integer therefore gives a different member, and
    ''' 81 lies beyond every member Bezeichnung2 declares.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Geschäftsführer")> Geschäftsführer
    <System.Xml.Serialization.XmlEnum("Gesetzliche Erbe(Erbin)")> Gesetzliche_Erbe
    <System.Xml.Serialization.XmlEnum("Gesetzliche Vertreter")> Gesetzliche_Vertreter
    <System.Xml.Serialization.XmlEnum("Gläubiger")> Gläubiger
    <System.Xml.Serialization.XmlEnum("Großeltern")> Großeltern
    <System.Xml.Serialization.XmlEnum("Großmutter")> Großmutter
    <System.Xml.Serialization.XmlEnum("Großvater")> Großvater
    <System.Xml.Serialization.XmlEnum("Hauptbevollmächtigte")> Hauptbevollmächtigte
    ''' <summary>
    ''' Hoferbe_ ends in an underscore because only the space before "(Hoferbin)" survives in the
    ''' identifier. ToString returns "Hoferbe_", while XML carries "Hoferbe (Hoferbin)".
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Hoferbe (Hoferbin)")> Hoferbe_
    <System.Xml.Serialization.XmlEnum("Inhaber der Firma")> Inhaber_der_Firma
    <System.Xml.Serialization.XmlEnum("Jugendamt")> Jugendamt
    <System.Xml.Serialization.XmlEnum("Kammer")> Kammer
    <System.Xml.Serialization.XmlEnum("Kammermitglied")> Kammermitglied
    <System.Xml.Serialization.XmlEnum("Kind")> Kind
    <System.Xml.Serialization.XmlEnum("Kläger")> Kläger
    <System.Xml.Serialization.XmlEnum("Kontrollbetreuer")> Kontrollbetreuer
    <System.Xml.Serialization.XmlEnum("Korrespondenzanwalt(-anwältin)")> Korrespondenzanwalt
    <System.Xml.Serialization.XmlEnum("Kostenschuldner")> Kostenschuldner
    <System.Xml.Serialization.XmlEnum("Landwirtschaftsrichter")> Landwirtschaftsrichter
    <System.Xml.Serialization.XmlEnum("Lebenspartner")> Lebenspartner
    ''' <summary>
    ''' Liquidator, Hauptbevollmächtigte and Testamentsvollstrecker also appear in Bezeichnung2
    ''' under the same labels. XmlSerializer chooses the enum from the declared type of the field,
    ''' so identical text maps to different values: Liquidator is 101 here and 19 there.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Liquidator")> Liquidator
    <System.Xml.Serialization.XmlEnum("Minderjährige")> Minderjährige
    <System.Xml.Serialization.XmlEnum("Mitvormund")> Mitvormund
    <System.Xml.Serialization.XmlEnum("Mündel")> Mündel
    <System.Xml.Serialization.XmlEnum("Mutter")> Mutter
    <System.Xml.Serialization.XmlEnum("Nachbesserungsgläubiger")> Nachbesserungsgläubiger
    <System.Xml.Serialization.XmlEnum("Nachlasspfleger")> Nachlasspfleger
    <System.Xml.Serialization.XmlEnum("Nachlassverwalter")> Nachlassverwalter
    <System.Xml.Serialization.XmlEnum("Nebenkläger")> Nebenkläger
    ''' <summary>
    ''' In Neffe_Nichte, the space and opening bracket collapse into one underscore and the closing
    ''' bracket is dropped. The label stays "Neffe (Nichte)".
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Neffe (Nichte)")> Neffe_Nichte
    <System.Xml.Serialization.XmlEnum("Nicht verwandt")> Nicht_verwandt
    <System.Xml.Serialization.XmlEnum("Onkel (Tante)")> Onkel_Tante
    <System.Xml.Serialization.XmlEnum("Opfer")> Opfer
    <System.Xml.Serialization.XmlEnum("Pächter")> Pächter
    <System.Xml.Serialization.XmlEnum("Pflegeeltern")> Pflegeeltern
    <System.Xml.Serialization.XmlEnum("Pflegemutter des Mündels")> Pflegemutter_des_Mündels
    <System.Xml.Serialization.XmlEnum("Pfleger")> Pfleger
    <System.Xml.Serialization.XmlEnum("Pfleger für das Sammelvermögen")> Pfleger_für_das_Sammelvermögen
    <System.Xml.Serialization.XmlEnum("Pfleger für die Leibesfrucht")> Pfleger_für_die_Leibesfrucht
    <System.Xml.Serialization.XmlEnum("Pflegevater des Mündels")> Pflegevater_des_Mündels
    <System.Xml.Serialization.XmlEnum("Pflichtverteidiger")> Pflichtverteidiger
    <System.Xml.Serialization.XmlEnum("Privatbeklagte")> Privatbeklagte
    <System.Xml.Serialization.XmlEnum("Privatkläger")> Privatkläger
    <System.Xml.Serialization.XmlEnum("Prozessbevollmächtigte")> Prozessbevollmächtigte
    ''' <summary>
    ''' Hyphens in labels also become underscores. Prozesskostenhilfe_Anwalt stands for
    ''' "Prozesskostenhilfe-Anwalt(-Anwältin)", and the bracketed part is again absent from the
    ''' identifier.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Prozesskostenhilfe-Anwalt(-Anwältin)")> Prozesskostenhilfe_Anwalt
    <System.Xml.Serialization.XmlEnum("Prozesskostenhilfe-Korrespondenzanwalt(-anwältin)")> Prozesskostenhilfe_Korrespondenzanwalt
    <System.Xml.Serialization.XmlEnum("Rechtsbeschwerdeführer")> Rechtsbeschwerdeführer
    <System.Xml.Serialization.XmlEnum("Rechtsbeschwerdegegner")> Rechtsbeschwerdegegner
    <System.Xml.Serialization.XmlEnum("Revisionsbeklagte")> Revisionsbeklagte
    <System.Xml.Serialization.XmlEnum("Revisionskläger")> Revisionskläger
    <System.Xml.Serialization.XmlEnum("Sachberarbeiter")> Sachberarbeiter
    <System.Xml.Serialization.XmlEnum("Sachverständige")> Sachverständige
    <System.Xml.Serialization.XmlEnum("Schuldner")> Schuldner
    <System.Xml.Serialization.XmlEnum("Schwager(Schwägerin)")> Schwager
    <System.Xml.Serialization.XmlEnum("Schwiegermutter")> Schwiegermutter
    <System.Xml.Serialization.XmlEnum("Schwiegersohn")> Schwiegersohn
    <System.Xml.Serialization.XmlEnum("Schwiegertochter")> Schwiegertochter
    <System.Xml.Serialization.XmlEnum("Schwiegervater")> Schwiegervater
    <System.Xml.Serialization.XmlEnum("Sohn (Tochter)")> Sohn_Tochter
    <System.Xml.Serialization.XmlEnum("Soldat")> Soldat
    <System.Xml.Serialization.XmlEnum("Sonstige Beteiligte")> Sonstige_Beteiligte
    <System.Xml.Serialization.XmlEnum("Staatsanwaltschaft")> Staatsanwaltschaft
    <System.Xml.Serialization.XmlEnum("Stiefeltern")> Stiefeltern
    <System.Xml.Serialization.XmlEnum("Stiefmutter")> Stiefmutter
    <System.Xml.Serialization.XmlEnum("Stiefvater")> Stiefvater
    <System.Xml.Serialization.XmlEnum("Streithelfer Beklagte")> Streithelfer_Beklagte
    <System.Xml.Serialization.XmlEnum("Streithelfer Kläger")> Streithelfer_Kläger
    <System.Xml.Serialization.XmlEnum("Streitverkündete Beklagte")> Streitverkündete_Beklagte
    <System.Xml.Serialization.XmlEnum("Streitverkündete Kläger")> Streitverkündete_Kläger
    <System.Xml.Serialization.XmlEnum("Terminsbevollmächtigte")> Terminsbevollmächtigte
    <System.Xml.Serialization.XmlEnum("Testamentsvollstrecker")> Testamentsvollstrecker
    <System.Xml.Serialization.XmlEnum("Testator")> Testator
    <System.Xml.Serialization.XmlEnum("Übernehmer")>  Übernehmer
    ''' <summary>
    ''' Unterbevollmächtigte follows Übernehmer. Counting from Abwesenheitspfleger as 0, Übernehmer
    ''' is 153 and this member is 154.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Unterbevollmächtigte")> Unterbevollmächtigte
    <System.Xml.Serialization.XmlEnum("Ur-Enkel")> Ur_Enkel
    <System.Xml.Serialization.XmlEnum("Vater")> Vater
    <System.Xml.Serialization.XmlEnum("Veräußerer")> Veräußerer
    <System.Xml.Serialization.XmlEnum("Verfahrensbevollmächtigte")> Verfahrensbevollmächtigte
    <System.Xml.Serialization.XmlEnum("Verfahrenspfleger")> Verfahrenspfleger
    ''' <summary>
    ''' The section sign and the space are dropped from the identifier Verfahrensvertreter_787ZPO.
    ''' XML produced elsewhere must contain "Verfahrensvertreter (§787ZPO)" exactly, § included, for
    ''' this member to be read.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Verfahrensvertreter (§787ZPO)")> Verfahrensvertreter_787ZPO
    <System.Xml.Serialization.XmlEnum("Verfügungsbeklagte")> Verfügungsbeklagte
    <System.Xml.Serialization.XmlEnum("Verfügungskläger")> Verfügungskläger
    <System.Xml.Serialization.XmlEnum("Verkehrsanwalt(-anwältin)")> Verkehrsanwalt
    <System.Xml.Serialization.XmlEnum("Verlobte")> Verlobte
    <System.Xml.Serialization.XmlEnum("Vermächtnisnehmer")> Vermächtnisnehmer
    <System.Xml.Serialization.XmlEnum("Vermieter")> Vermieter
    <System.Xml.Serialization.XmlEnum("Verpächter")> Verpächter
    <System.Xml.Serialization.XmlEnum("Versorgungsträger")> Versorgungsträger
    <System.Xml.Serialization.XmlEnum("Verteidiger")> Verteidiger
    <System.Xml.Serialization.XmlEnum("Vertreter der Interessen des Ausgleichsfonds")> Vertreter_der_Interessen_des_Ausgleichsfonds
    <System.Xml.Serialization.XmlEnum("Vertreter der Staatskasse")> Vertreter_der_Staatskasse
    <System.Xml.Serialization.XmlEnum("Vertreter des Bundesinteresses beim Bundesverwaltungsgericht")> Vertreter_des_Bundesinteresses_beim_Bundesverwaltungsgericht
    <System.Xml.Serialization.XmlEnum("Vertreter des öffentlichen Interesses")> Vertreter_des_öffentlichen_Interesses
    <System.Xml.Serialization.XmlEnum("Verurteilte")> Verurteilte
    <System.Xml.Serialization.XmlEnum("Verwalter der Wohnungseigentumsgemeinschaft")> Verwalter_der_Wohnungseigentumsgemeinschaft
    <System.Xml.Serialization.XmlEnum("Verwaltungsbehörde")> Verwaltungsbehörde
    <System.Xml.Serialization.XmlEnum("Vollstreckungsgläubiger")> Vollstreckungsgläubiger
    <System.Xml.Serialization.XmlEnum("Vollstreckungsschuldner")> Vollstreckungsschuldner
    <System.Xml.Serialization.XmlEnum("Vorläufige Betreuer")> Vorläufige_Betreuer
    <System.Xml.Serialization.XmlEnum("Vormund")> Vormund
    <System.Xml.Serialization.XmlEnum("Vorsorgebevollmächtigte")> Vorsorgebevollmächtigte
    <System.Xml.Serialization.XmlEnum("Wahlverteidiger")> Wahlverteidiger
    <System.Xml.Serialization.XmlEnum("Widerbeklagte")> Widerbeklagte
    <System.Xml.Serialization.XmlEnum("Widerkläger")> Widerkläger
    <System.Xml.Serialization.XmlEnum("Wiederaufnahmebeklagte")> Wiederaufnahmebeklagte
    <System.Xml.Serialization.XmlEnum("Wiederaufnahmekläger")> Wiederaufnahmekläger
    ''' <summary>
    ''' The double underscore in Zahlungs__und_Auflagenempfänger comes from the label's hyphen and
    ''' the following space each turning into an underscore. The label remains "Zahlungs- und
    ''' Auflagenempfänger".
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Zahlungs- und Auflagenempfänger")> Zahlungs__und_Auflagenempfänger
    <System.Xml.Serialization.XmlEnum("Zeuge(Zeugin)")> Zeuge
    <System.Xml.Serialization.XmlEnum("Zeugenbeistand")> Zeugenbeistand
    <System.Xml.Serialization.XmlEnum("Zulassungsantragsgegner")> Zulassungsantragsgegner
    <System.Xml.Serialization.XmlEnum("Zulassungsantragsteller")> Zulassungsantragsteller
    <System.Xml.Serialization.XmlEnum("Zustellbevollmächtigte")> Zustellbevollmächtigte
    ''' <summary>
    ''' Last member, value 193. Appending new members after it leaves every existing number
    ''' unchanged, whereas inserting alphabetically would shift all later values.
    ''' </summary>
    <System.Xml.Serialization.XmlEnum("Zustellungsvertreter (§6ZVG)")> Zustellungsvertreter_6ZVG


End Enum
