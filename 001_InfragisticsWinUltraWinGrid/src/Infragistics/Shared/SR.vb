' Resolves localized strings and objects from the assembly's
' "Infragistics.Win.UltraWinGrid.strings" resources through one lazily created shared instance.
' Every GetString and GetUncustomizedString overload funnels into GetStringHelper. The customized
' path first asks the resource customizer and falls back to the resource manager, while the
' uncustomized path goes straight to the resources. When arguments are supplied, the text is then
' used as a format string. The attribute classes feed designer category, description and property
' page captions through the uncustomized path, so the text given to their constructors acts as a
' resource key.
Imports Infragistics.Win.UltraWinGrid
Imports System.Globalization

Namespace Global.Infragistics.Shared

#Region "SR class"
    ''' <summary>
    ''' Loads the localized strings and objects of the assembly.
    ''' </summary>
    Friend NotInheritable Class SR
        Private resources As System.Resources.ResourceManager = Nothing

        ''' <summary>
        ''' Created on first use by GetLoader and shared by every call after that.
        ''' </summary>
        Private Shared loader As SR = Nothing

        Private Sub New()
            Dim baseName As String = "Infragistics.Win.UltraWinGrid.strings"
            ' Resources are looked up under this base name in the assembly that defines SR, and
            ' ResourceManager picks culture-specific satellite resources from there.
            Me.resources = New System.Resources.ResourceManager(baseName, Me.GetType().Assembly)
        End Sub

        Private Shared Function GetLoader() As SR
            ' Double-checked locking: the outer test skips the lock once the instance exists, and
            ' the inner test stops two threads that both saw Nothing from each building an
            ' instance.
            If loader Is Nothing Then
                Dim lockType As Type = GetType(SR)
                SyncLock lockType
                    If loader Is Nothing Then
                        loader = New SR()
                    End If
                End SyncLock
            End If
            Return loader
        End Function

        Public Shared Function GetString(ByVal name As String) As String
            ' A Nothing culture makes ResourceManager use the current UI culture.
            Return GetString(CType(Nothing, CultureInfo), name)
        End Function

        Public Shared Function GetString(ByVal name As String, ByVal ParamArray args() As Object) As String
            Return GetString(CType(Nothing, CultureInfo), name, args)
        End Function

        Public Shared Function GetString(ByVal culture As CultureInfo, ByVal name As String) As String
            ' The typed Nothing selects the overload that takes an argument array, and a Nothing
            ' array means the text is not formatted.
            Return GetString(culture, name, CType(Nothing, Object()))
        End Function

        Public Shared Function GetString(ByVal culture As CultureInfo, ByVal name As String, ByVal ParamArray args() As Object) As String
            Return GetStringHelper(True, culture, name, args)
        End Function

        Private Shared Function GetStringHelper(ByVal allowCustomizedStrings As Boolean, ByVal culture As CultureInfo, ByVal name As String, ByVal ParamArray args() As Object) As String
            Dim text As String = Nothing

            If allowCustomizedStrings Then
                ' Any non-Nothing string the customizer returns is used as it is, and the
                ' resources are not consulted.
                text = Global.ResourceCustomizerLocator.Customizer.GetCustomizedString(name)
            End If

            If text Is Nothing Then
                Dim srLoader As SR = GetLoader()
                If srLoader Is Nothing Then
                    Return Nothing
                End If
                ' ResourceManager returns Nothing when the name is not present in any resource set
                ' of the culture fallback chain.
                text = srLoader.resources.GetString(name, culture)
            End If

            ' Formatting happens only when there is at least one argument, so texts holding braces
            ' come back unchanged when called without arguments. Example: "{0} rows" with argument
            ' 5 gives "5 rows". A name found nowhere leaves text Nothing, and String.Format then
            ' throws ArgumentNullException.
            If Not args Is Nothing AndAlso args.Length > 0 Then
                text = String.Format(CType(Nothing, IFormatProvider), text, args)
            End If

            Return text
        End Function

        Public Shared Function GetUncustomizedString(ByVal name As String) As String
            Return GetUncustomizedString(CType(Nothing, CultureInfo), name)
        End Function

        Public Shared Function GetUncustomizedString(ByVal name As String, ByVal ParamArray args() As Object) As String
            Return GetUncustomizedString(CType(Nothing, CultureInfo), name, args)
        End Function

        Public Shared Function GetUncustomizedString(ByVal culture As CultureInfo, ByVal name As String) As String
            Return GetUncustomizedString(culture, name, CType(Nothing, Object()))
        End Function

        Public Shared Function GetUncustomizedString(ByVal culture As CultureInfo, ByVal name As String, ByVal ParamArray args() As Object) As String
            ' False bypasses the customizer and gives the text shipped in the resources.
            Return GetStringHelper(False, culture, name, args)
        End Function

        Public Shared Function GetObject(ByVal name As String) As Object
            Return GetObject(CType(Nothing, CultureInfo), name)
        End Function

        Public Shared Function GetObject(ByVal culture As CultureInfo, ByVal name As String) As Object
            Dim srLoader As SR = GetLoader()
            If srLoader Is Nothing Then
                Return Nothing
            End If
            ' Objects have no customizer step; they come straight from the resources.
            Return srLoader.resources.GetObject(name, culture)
        End Function
    End Class
#End Region ' SR class

#Region "LocalizedCategoryAttribute class"
    <AttributeUsage(AttributeTargets.All And Not AttributeTargets.GenericParameter, AllowMultiple:=False, Inherited:=True)> _
    Friend NotInheritable Class LocalizedCategoryAttribute
        Inherits System.ComponentModel.CategoryAttribute

        Public Sub New(ByVal category As String)
            MyBase.New(category)
        End Sub

        Protected Overrides Function GetLocalizedString(ByVal value As String) As String
            ' CategoryAttribute calls this with the constructor's text the first time its Category
            ' is read, and that text is treated as a resource key.
            Return SR.GetUncustomizedString(CType(Nothing, CultureInfo), value)
        End Function
    End Class
#End Region ' LocalizedCategoryAttribute class

#Region "LocalizedDescriptionAttribute class"
    <AttributeUsage(AttributeTargets.All And Not AttributeTargets.GenericParameter, AllowMultiple:=False, Inherited:=True)> _
    Friend NotInheritable Class LocalizedDescriptionAttribute
        Inherits System.ComponentModel.DescriptionAttribute

        ''' <summary>
        ''' Makes the lookup run only on the first read; afterwards DescriptionValue holds the
        ''' resolved text.
        ''' </summary>
        Private loaded As Boolean = False

        Public Sub New(ByVal description As String)
            MyBase.New(description)
        End Sub

        Public Overrides ReadOnly Property Description() As String
            Get
                If Not Me.loaded Then
                    Me.loaded = True
                    ' The constructor's text is replaced by the looked-up resource, so a key with
                    ' no resource leaves the description Nothing.
                    Me.DescriptionValue = SR.GetUncustomizedString(CType(Nothing, CultureInfo), MyBase.Description)
                End If
                Return MyBase.Description
            End Get
        End Property
    End Class
#End Region ' LocalizedDescriptionAttribute class

#Region "LocalizedUltraPropertyPageAttribute class"
    ''' <summary>
    ''' AllowMultiple lets one class declare several property pages.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)> _
    Friend NotInheritable Class LocalizedUltraPropertyPageAttribute
        Inherits UltraPropertyPageAttribute

        Public Sub New(ByVal tabCaption As String, ByVal ultraPropControlType As System.Type)
            MyBase.New(tabCaption, ultraPropControlType)
        End Sub

        Public Sub New(ByVal tabCaption As String, ByVal ultraPropControlType As String)
            MyBase.New(tabCaption, ultraPropControlType)
        End Sub

        Public Overrides ReadOnly Property TabCaption() As String
            Get
                ' Unlike the description, the caption is looked up again on every read.
                Return SR.GetUncustomizedString(CType(Nothing, CultureInfo), MyBase.TabCaption)
            End Get
        End Property
    End Class
#End Region ' LocalizedUltraPropertyPageAttribute class

End Namespace
