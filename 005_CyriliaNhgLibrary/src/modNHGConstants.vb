''' <summary>
''' Holds the shared enumerations and numeric code constants that the library's calculations compare
''' against: energy classes, kinds of income proof, financing types, interest agreements, and
''' employment, property, repayment and guarantee types, plus applicant selectors. Nothing here runs
''' or keeps state; the values matter only as agreed numbers, and the region titles pair each
''' constant group with a named code table.
''' </summary>
Friend Module modNhgConstants

    ''' <summary>
    ''' Values 1 to 9 run from E_eklA__ to E_eklG in the order the names are listed, but E_eklA___,
    ''' E_eklA____ and the last two classes are numbered after G, so comparing the numbers does not
    ''' rank the classes across the whole enum.
    ''' </summary>
    Public Enum ENUM_EnergieklasseType
        E_eklOnbekend = 0
        E_eklA__ = 1
        E_eklA_ = 2
        E_eklA = 3
        E_eklB = 4
        E_eklC = 5
        E_eklD = 6
        E_eklE = 7
        E_eklF = 8
        E_eklG = 9
        E_eklA___ = 10
        E_eklA____ = 11
        E_eklEnergieNeutraal = 12
        E_eklNulOpDeMeter = 13
    End Enum

    Public Const SNGPCMINTOETSRENTE As Single = 6

    Public Enum ENUM_ToetsinkomenOpties
        'niet wijzigen, maak nieuwe voor favoriet-toetsinkomen
        E_tioOnbekend = 0
        ''' <summary>
        ''' Each option is a distinct power of two, so several can be held in one Integer with Or
        ''' and tested with And; for example E_tioUWV Or E_tioIBStukken gives 1 + 8 = 9, and 9 And 8
        ''' is non-zero. The value 0 means no option is set.
        ''' </summary>
        E_tioUWV = 1
        E_tioWerkgeversverklaring = 2
        E_tioPespectiefverklaring = 4
        E_tioIBStukken = 8
        E_tioAccountantverklaring = 16
        E_tioEigenInvoer = 32
        E_tioUitkeringsinstantie = 64
        E_tioInkomensbewijs = 128
        E_tioUniformPensioenOverzicht = 256
        E_tioArbeidsmarktscan = 512
    End Enum

    Public Enum ENUM_TypeFinanciering As Integer
        E_tfOnbekend = 0
        E_tfAankoopBestaandeBouw = 1
        E_tfAankoopNieuwbouw = 2
        E_tfOversluiten = 3
        E_tfHeropname = 4
        E_tf2eHypotheek = 5
        E_tf3eHypotheek = 6
        E_tf4eHypotheek = 7
        E_tfOmzetting = 8
        E_tf1eHypotheek = 9
        ' Purchase of an existing home under its short name. The types below have no code in the
        ' files of this part; they follow on from 9.
        E_tfAankoop = 1
        E_tfVerbouw = 10
        E_tfHypotheekbedragAanwenden = 11
        E_tInvestering = 12
        E_tfOntbrekendVermogen = 13
        E_tfOverwaarde = 14
        E_tfOversluitenCondities = 15
        E_tfOverwaardeNieuw = 16
    End Enum

    Public Enum ENUM_HDN_RenteAfspraken
        E_raOnbekend = 0
        E_raRentevast = 1
        E_raRentedempend = 2
        E_raContinuVariabel = 3
        E_raCorrectie = 4
        E_raPlafondClick = 5
        E_raSamengesteld = 6
        E_raOrientatie = 9
    End Enum


    Public Const SNS_BUDGETRENTE_PASSERENBINNENTWEEMAANDEN As Long = 2

#Region "DIVERS"
    Public Const FULLVAST As Integer = 1
    Public Const FULLTIJDELIJK As Integer = 2
    Public Const PARTVAST As Integer = 3
    Public Const PARTTIJDELIJK As Integer = 4

#End Region

#Region "DIENSTVERBAND <--> TIE_DIENSTVERBAND_TPE"


    Public Const TYPDIENSTVERBANDSTUDENT As Integer = 7
    Public Const TYPDIENSTVERBANDVUT As Integer = 8
    Public Const TYPDIENSTVERBANDHUISMV As Integer = 10
    Public Const TYPDIENSTVERBANDGEEN As Integer = 11
    Public Const TYPDIENSTVERBANDONBEKEND As Integer = 12
    Public Const TYPDIENSTVERBANDDGA As Integer = 13
    ''' <summary>
    ''' These employment codes share one numbering with FULLVAST through PARTTIJDELIJK above;
    ''' numbers left out, such as 5, 6 and 9, have no constant here.
    ''' </summary>
    Public Const FULLTIJDELIJKGEENINTENT As Integer = 14
    Public Const PARTTIJDELIJKGEENINTENT As Integer = 15
    Public Const TYPDIENSTVERBANDSEIZOENSARB As Integer = 17
    Public Const TYPDIENSTVERBANDZONDERBESCH As Integer = 20
    Public Const TYPDIENSTVERBANDVUTPREPENSIOEN As Integer = 23
    Public Const TYPDIENSTVERBANDPENSIOEN As Integer = 24
    Public Const TYPDIENSTVERBANDLIJFRENTE As Integer = 25
    Public Const TYPDIENSTVERBANDBIJSTAND As Integer = 26



#End Region


#Region "TYPPANDOBJECT <--> TIE_Onderwerp_Type"
    Public Const TYPEENSGEZINSWONING As Integer = 1
    Public Const TYPEENSGEZINSWONINGMETGARAGE As Integer = 2
    Public Const TYPAPPARTEMENT As Integer = 3
    Public Const TYPAPPARTEMENTMETGARAGE As Integer = 4
    Public Const TYPWINKELWOONHUIS As Integer = 5
    Public Const TYPWOONHUISMETBEDRIJFSRUIMTE As Integer = 6
    Public Const TYPWINKEL As Integer = 7
    Public Const TYPBEDRIJFSPAND As Integer = 8
    Public Const TYPRECREATIEWONING As Integer = 9
    Public Const TYPBOERDERIJ As Integer = 10
    Public Const TYPZAKELIJKONDERPAND As Integer = 11
    Public Const TYPAGRARISCHEBOUWGROND As Integer = 12
    Public Const TYPGARAGE As Integer = 13
    Public Const TYPBOUWKAVEL As Integer = 14
    Public Const TYPWOONSCHIP As Integer = 15
    Public Const TYPPLEZIERVAARTUIG As Integer = 16

    'voor lening tbv pand:
    Public Const SNGPCVON As Single = 0.97

#End Region


#Region "TYPE_AFLOSVORM <--> TIE_AFLOSVORM_TPE en TYPE_AFLOSVORM_KLANT"
    Public Const TYPAFLOSVORMANNUITEIT As Integer = 1
    Public Const TYPAFLOSVORMLINEAIR As Integer = 2
    Public Const TYPAFLOSVORMSPAAR As Integer = 4
    Public Const TYPAFLOSVORMAFLOSVRIJ As Integer = 5
    Public Const TYPAFLOSVORMSPAARREKENING As Integer = 13
    Public Const TYPAFLOSVORMANNUITEITUITGESTELD As Integer = 20
    Public Const TYPAFLOSVORMANNUITEITBLOK As Integer = 21

#End Region


#Region "TYPE_GARANTIE <--> TIE_GARANTIE_TPE"
    Public Const TYPNHG As Integer = 1
    Public Const TYPGEMEENTEGARANTIE As Integer = 2
    Public Const TYPGEENGARANTIE As Integer = 3
#End Region

#Region "AANVRAGERS"
    Public Const AANVRAGER_1 As Integer = 1
    Public Const AANVRAGER_2 As Integer = 2
    ''' <summary>
    ''' The pair is coded as 0, not as 1 Or 2, so an Integer left at its default value already
    ''' selects both applicants.
    ''' </summary>
    Public Const AANVRAGER_1_EN_2 As Integer = 0
#End Region

End Module
