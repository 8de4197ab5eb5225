' Declares a settings class that adds no members of its own to cSettings.
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Ralvaria.DatabaseSyncClient
Imports Ralvaria.Models
Imports Ralvaria.Utilities
Imports Ralvaria.Mapping
Imports Ralvaria.Controls

Public Class cClientSettings
    Inherits cSettings

End Class
