Imports Selvolio.Adressen.Shared.CServices
Imports Selvolio.Web.Application.Rmo

''' <summary>
''' Stellt Funktionalitäten bereit um Benutzer mit BEA und Ravins Funktionalität zu identifizieren.
''' </summary>
Public Interface IBeaUtil

    ''' <summary>
    ''' Liefert alle Benutzer in der Support-Informationen bei denen zumindest einmal die BEA-Funkion verwendet wurde.
    ''' ( Es können auch Benutzer dabei sein, welche nicht mehr existieren oder als inaktiv gekennzeichnet sind. )
    ''' </summary>
    ''' <returns>Benutzer</returns>
    Function GetUsersWithBea() As IEnumerable(Of UserInfo)

    ''' <summary>
    ''' Liefert alle Anwälte mit BEA der am Server angemeldet sind.
    ''' </summary>
    ''' <returns>Anwälte</returns>
    Function GetLawyersWithBea() As IEnumerable(Of UserInfo)

End Interface
