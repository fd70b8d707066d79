Imports System.Configuration
Imports System.Collections.Specialized

Namespace Utils
    Public Class Config

#Region " Constants "

        ''' <summary>
        ''' Section names given to ConfigurationManager.GetSection; proLoad picks one for each
        ''' enuSection member.
        ''' </summary>
        Private Const c_strExceptionSectionName As String = "UnhandledException"
        Private Const c_strAppSectionName As String = "appSettings"
        Private Const c_strMailSectionName As String = "MailSettings"

#End Region

#Region " Public Items "
        ''' <summary>
        ''' Each member selects one of the section names above inside proLoad; a value outside these
        ''' three reads no section and yields an empty collection.
        ''' </summary>
        Public Enum enuSection
            UnhandledException
            AppSettins
            MailSettings
        End Enum
#End Region

#Region " Private Variables "
        'Collection of pairs (key, Values)
        ' Also exists a name value list (similar to a Dictionary) that can store multiple types of keys
        ' the collection stores ALWAYS strings
        ' One per thread, so that a thread reading another section cannot replace it between
        ' proLoad and the lookup.
        <ThreadStatic> Private Shared g_nvc As NameValueCollection
#End Region

#Region " Methods "
        ''' <summary>
        ''' Reads the requested section again on every call and stores it in this thread's g_nvc,
        ''' which each getter reads right after calling this; a failure inside GetSection is
        ''' rethrown unchanged.
        ''' </summary>
        Private Shared Sub proLoad(p_Section As enuSection)
            Dim objSection As Object
            objSection = Nothing
            Try
                Select Case p_Section
                    Case enuSection.AppSettins : objSection = ConfigurationManager.GetSection(c_strAppSectionName)
                    Case enuSection.UnhandledException : objSection = ConfigurationManager.GetSection(c_strExceptionSectionName)
                    Case enuSection.MailSettings : objSection = ConfigurationManager.GetSection(c_strMailSectionName)
                End Select
            Catch ex As Exception
                Throw
            End Try

            ' A missing section becomes an empty collection, so every lookup returns Nothing and
            ' the getters return their defaults.
            If (objSection Is Nothing) Then
                g_nvc = New NameValueCollection()
                Return
            End If

            Try
                ' The cast succeeds only for sections handled as name/value lists, such as
                ' appSettings; anything else is wrapped in a ConfigurationErrorsException.
                g_nvc = CType(objSection, NameValueCollection)
            Catch ex As Exception
                Throw New ConfigurationErrorsException("The <UnhandledException> section is present in the .config file, but it does not appear to be a name value collection.", ex)
            End Try

        End Sub

        Public Shared Function funGet_Integer(p_Section As enuSection, p_strKey As String, Optional p_intDefault As Integer = 0) As Integer
            proLoad(p_Section)

            Dim strValue As String
            Dim intResult As Integer
            strValue = g_nvc(p_strKey)

            ' In VB a Nothing string equals "", so an absent key and an empty value both return
            ' the default.
            If (strValue = "") Then Return p_intDefault

            Try
                ' Unparsable or out-of-range text also gives the default, e.g. "12a" or
                ' "2147483648".
                intResult = Convert.ToInt32(strValue)
            Catch ex As System.Exception
                intResult = p_intDefault
            End Try

            Return intResult
        End Function

        Public Shared Function funGet_Boolean(p_Section As enuSection, p_strKey As String, Optional p_bolDefault As Boolean = False) As Boolean
            proLoad(p_Section)

            Dim strtempVal As String
            strtempVal = g_nvc(p_strKey)

            If (strtempVal = "") Then Return p_bolDefault

            ' Matching ignores case, so "1", "true" and "TRUE" give True, while any other
            ' non-empty text such as "yes" gives False rather than the default.
            Select Case strtempVal.ToLower
                Case "1", "true"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Shared Function funGet_String(p_Section As enuSection, p_strKey As String, Optional p_strDefault As String = Nothing) As String
            proLoad(p_Section)

            Dim strtempVal As String
            strtempVal = g_nvc(p_strKey)

            ' An empty value counts as absent and returns p_strDefault, which is Nothing unless
            ' given.
            If (strtempVal = "") Then Return p_strDefault
            Return strtempVal
        End Function

        ''' <summary>
        ''' Treveses the path to avoid the web path ~/
        ''' </summary>
        ''' <param name="p_Section"></param>
        ''' <param name="p_strKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function funGet_Path(p_Section As enuSection, p_strKey As String) As String
            proLoad(p_Section)
            Dim strPath As String
            ' The "" default keeps strPath non-null, so a missing key yields AppBase itself after
            ' Combine.
            strPath = funGet_String(p_Section, p_strKey, "")

            If strPath.StartsWith("~/") Then
                ' Replace removes every "~/" in the string; e.g. "~/logs/app.log" becomes
                ' "logs/app.log" and is then joined to AppBase.
                strPath = strPath.Replace("~/", "")
            End If

            ' Rooted paths such as "C:\data" are returned as they are; only relative ones are
            ' joined to AppBase.
            If IO.Path.IsPathRooted(strPath) Then
            Else
                strPath = IO.Path.Combine(AppBase, strPath)
            End If

            Return strPath
        End Function

        ''' <summary>
        ''' Convert.ToString turns a missing APPBASE entry into an empty string.
        ''' </summary>
        Private Shared ReadOnly Property AppBase() As String
            Get
                Return Convert.ToString(AppDomain.CurrentDomain.GetData("APPBASE"))
            End Get
        End Property

#End Region

    End Class

End Namespace
