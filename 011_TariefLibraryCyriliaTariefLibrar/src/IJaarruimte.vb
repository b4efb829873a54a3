Imports System.Runtime.InteropServices

''' <summary>
''' This GUID is the interface's COM ID. COM clients bound to it no longer find the interface if it
''' changes.
''' </summary>
<Guid("5E207C0D-8A58-4cd1-A994-FF0EFDE9314E")> _
Public Interface IJaarruimte


    ''' <summary>
    ''' Specificeert het premieloon als percentage van het inkomen.
    ''' </summary>
    ''' <remarks>Het premieloon wordt volgens art. 15 Wet structuur 
    ''' uitvoeringsorganisatie werk en inkomen (Wet SUWI) bepaald, 
    ''' maar de rekenvoorschriften en ministeriële regeling in verband 
    ''' met de vaststelling van het uurloon, het middelloon en het 
    ''' eindloon in de Werknemersverzekeringen (SUWI) 
    ''' verlagen dit bedrag tot het premieloon.
    ''' </remarks>
    Property Pc_Premiegrondslag() As Single

    ''' <summary>
    ''' Specificeert de aangroei van het pensioen als percentage van het salaris.
    ''' </summary>
    Property Pc_Pensioenaangroei() As Single

End Interface
