Module modEnum

    'TeleMed-Interface
    Enum GPGrEnum
        ''' <summary>
        ''' Numbering starts at 1 and there is no zero member, so an unset GPGrEnum (value 0)
        ''' matches no group. Each member has an explicit number. Changing or reusing a number
        ''' changes what any stored value means.
        ''' </summary>
        sbGPGrMitarb = 1                 '"Benutzer"
        sbGPGrVerord = 2                 '"Verordner"
        sbGPGrPat = 3                    '"Patienten"
        sbGPGrAuftrGebKD = 4             '"Auftraggeber-/Kostenträger"
        sbGPGrPrax = 5                   '"Vertragspartner"
        sbGPGrKlinik = 6                 '"Klinik"
        sbGPGrHerst = 7                  '"Hersteller"
        sbGPGrLief = 8                   '"Lieferanten (volle Anschrift notwendig!)"
        sbGPGrAdr = 9                    '"Adressenkäufer (Ärzte)"
        sbGPGrKraKa = 10                 '"Krankenkassen"
        sbGPGrPflegeDienste = 11         '"Pflegedienste"
        sbGPGrReferenten = 12            '"Referenten"
        sbGPGrAnbieter = 13              '"Anbieter"
        sbGPGrPflegekraefte = 14  '"Pflegekräfte"
        sbGPGrAuftrVermittler = 15       '"Vermittler"
        sbGPGrRezAbrechDL = 16      '"Rezeptabrechnungsdienstleister(Verkauf von Waren an den Apotheker)"
        sbGPGrFrachtDL = 17       '"Frachtführer/Logistiker (Verkauf von Waren an den Apotheker)"
        sbGPGrLohnhersteller = 18    '"Lohnhersteller"
        sbGPGrLohnauftraggeber = 19  '"Lohnauftraggeber
    End Enum

End Module
