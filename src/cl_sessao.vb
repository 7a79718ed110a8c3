''' <summary>
''' Holds per-session values in private fields: user identity and level, database connection
''' details, the Licenciado and VersaoDemo flags, the FicheiroIni path, AcessoSectores and the
''' company in use. Each property reads or writes its own field directly, so any value is stored as
''' given, including Nothing. Setters have no side effects and no call order is required. Until set,
''' strings are empty, User_Nivel is 0 and the flags start at Licenciado False and VersaoDemo True.
''' </summary>
Public Class cl_sessao

    Private myUserId As String = String.Empty
    Private myUserName As String = String.Empty
    Private myUserNivel As Integer = 0
    Private myConnectionString As String = String.Empty
    Private myLicenciado As Boolean = False
    ''' <summary>
    ''' The flags start in opposite states, so a new instance reports VersaoDemo True and Licenciado
    ''' False; setting one never changes the other.
    ''' </summary>
    Private myVersaoDemo As Boolean = True
    Private myServidor As String = String.Empty
    Private mySqlUser As String = String.Empty
    Private mySqlPassword As String = String.Empty
    Private myNomeBaseDados As String = String.Empty
    Private myFicheiroIni As String = String.Empty

    Private myAcessoSectores As String = String.Empty
    Private myEmpresa As String = String.Empty
    Private myEmpresa_Nome As String = String.Empty

    Public Property User_Id() As String
        Get
            Return myUserId
        End Get
        Set(ByVal value As String)
            myUserId = value
        End Set
    End Property

    Public Property User_Name() As String
        Get
            Return myUserName
        End Get
        Set(ByVal value As String)
            myUserName = value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until assigned, and any Integer, including negative values, is accepted.
    ''' </summary>
    Public Property User_Nivel() As Integer
        Get
            Return myUserNivel
        End Get
        Set(ByVal value As Integer)
            myUserNivel = value
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as assigned; it is not built from Servidor, NomeBaseDados, SqlUser or
    ''' SqlPassword, so later changes to those leave this value unchanged.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return myConnectionString
        End Get
        Set(ByVal value As String)
            myConnectionString = value
        End Set
    End Property

    Public Property Licenciado() As Boolean
        Get
            Return myLicenciado
        End Get
        Set(ByVal value As Boolean)
            myLicenciado = value
        End Set
    End Property

    Public Property VersaoDemo() As Boolean
        Get
            Return myVersaoDemo
        End Get
        Set(ByVal value As Boolean)
            myVersaoDemo = value
        End Set
    End Property

    Public Property Servidor() As String
        Get
            Return myServidor
        End Get
        Set(ByVal value As String)
            myServidor = value
        End Set
    End Property

    Public Property NomeBaseDados() As String
        Get
            Return myNomeBaseDados
        End Get
        Set(ByVal value As String)
            myNomeBaseDados = value
        End Set
    End Property


    Public Property SqlUser() As String
        Get
            Return mySqlUser
        End Get
        Set(ByVal value As String)
            mySqlUser = value
        End Set
    End Property

    Public Property SqlPassword() As String
        Get
            Return mySqlPassword
        End Get
        Set(ByVal value As String)
            mySqlPassword = value
        End Set
    End Property

    Public Property FicheiroIni() As String
        Get
            Return myFicheiroIni
        End Get
        Set(ByVal value As String)
            myFicheiroIni = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a single string with no parsing or splitting here, and it stays empty until
    ''' assigned.
    ''' </summary>
    Public Property AcessoSectores() As String
        Get
            Return myAcessoSectores
        End Get
        Set(ByVal value As String)
            myAcessoSectores = value
        End Set
    End Property

    ''' <summary>
    ''' Empresa_Uso and Empresa_Uso_Nome use separate fields, so callers must set both to keep them
    ''' matching.
    ''' </summary>
    Public Property Empresa_Uso() As String
        Get
            Return myEmpresa
        End Get
        Set(ByVal value As String)
            myEmpresa = value
        End Set
    End Property

    Public Property Empresa_Uso_Nome() As String
        Get
            Return myEmpresa_Nome
        End Get
        Set(ByVal value As String)
            myEmpresa_Nome = value
        End Set
    End Property

End Class
