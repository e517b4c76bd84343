' Stand-in for the outside library MilaLia.Core, which no registry serves: only the member DW calls.
Imports System.Runtime.CompilerServices

Namespace MilaLia.Core.Extensions.Collections.Dictionaries
    Public Module DictionaryExtensions
        ''' <summary>
        ''' The value stored under key, or defaultValue when the key is absent.
        ''' </summary>
        <Extension()>
        Public Function [Try](Of TKey, TValue)(dict As IDictionary(Of TKey, TValue), key As TKey, defaultValue As TValue) As TValue
            Return InovarMais.Core.Extensions.Collections.Lists.Try(dict, key, defaultValue)
        End Function
    End Module
End Namespace
