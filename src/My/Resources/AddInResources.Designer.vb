Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module AddInResources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DordaNex.AddInResources", GetType(AddInResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property AddOwnVATRate() As String
            Get
                Return ResourceManager.GetString("AddOwnVATRate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property BruttoNettoLong() As String
            Get
                Return ResourceManager.GetString("BruttoNettoLong", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property BruttoNettoShort() As String
            Get
                Return ResourceManager.GetString("BruttoNettoShort", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CircularRefs() As String
            Get
                Return ResourceManager.GetString("CircularRefs", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CrossReference() As String
            Get
                Return ResourceManager.GetString("CrossReference", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorBNNBConvert() As String
            Get
                Return ResourceManager.GetString("ErrorBNNBConvert", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorBNNBConvertSelection() As String
            Get
                Return ResourceManager.GetString("ErrorBNNBConvertSelection", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorCellEditing() As String
            Get
                Return ResourceManager.GetString("ErrorCellEditing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorCircularsNotFound() As String
            Get
                Return ResourceManager.GetString("ErrorCircularsNotFound", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorCopyFormularsArray() As String
            Get
                Return ResourceManager.GetString("ErrorCopyFormularsArray", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorCopyFormularsProtected() As String
            Get
                Return ResourceManager.GetString("ErrorCopyFormularsProtected", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorCopyFormularsSameSize() As String
            Get
                Return ResourceManager.GetString("ErrorCopyFormularsSameSize", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorCopyFormularsSelection() As String
            Get
                Return ResourceManager.GetString("ErrorCopyFormularsSelection", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorCopyFormularsSelectionSize() As String
            Get
                Return ResourceManager.GetString("ErrorCopyFormularsSelectionSize", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorFormularResultsArray() As String
            Get
                Return ResourceManager.GetString("ErrorFormularResultsArray", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorFormularResultsMultiSelect() As String
            Get
                Return ResourceManager.GetString("ErrorFormularResultsMultiSelect", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorFormularResultsSelection() As String
            Get
                Return ResourceManager.GetString("ErrorFormularResultsSelection", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorFormularsListNoFormulars() As String
            Get
                Return ResourceManager.GetString("ErrorFormularsListNoFormulars", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorFormularsProtectNoFormulars() As String
            Get
                Return ResourceManager.GetString("ErrorFormularsProtectNoFormulars", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorFormularsProtectOneOrMore() As String
            Get
                Return ResourceManager.GetString("ErrorFormularsProtectOneOrMore", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorNamesRefNoNames() As String
            Get
                Return ResourceManager.GetString("ErrorNamesRefNoNames", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorNoVATRates() As String
            Get
                Return ResourceManager.GetString("ErrorNoVATRates", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorVATRateExists() As String
            Get
                Return ResourceManager.GetString("ErrorVATRateExists", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorWorkbookProtected() As String
            Get
                Return ResourceManager.GetString("ErrorWorkbookProtected", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NameNotUsed() As String
            Get
                Return ResourceManager.GetString("NameNotUsed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NettoBruttoLong() As String
            Get
                Return ResourceManager.GetString("NettoBruttoLong", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NettoBruttoShort() As String
            Get
                Return ResourceManager.GetString("NettoBruttoShort", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Other() As String
            Get
                Return ResourceManager.GetString("Other", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property OtherVATRate() As String
            Get
                Return ResourceManager.GetString("OtherVATRate", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
