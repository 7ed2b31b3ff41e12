Imports System.Reflection
Imports System.Runtime.InteropServices

' アセンブリに関する一般情報は、次の属性セットによって制御されます。
' アセンブリに関連付けられている情報を変更するには、
' これらの属性値を変更してください。

' アセンブリに関連付けられているタイトルを表示します。
<Assembly: AssemblyTitle("PpgDocumentObjects")> 
' アセンブリの製品名を制御します
<Assembly: AssemblyProduct("Lorvolin.Kestrel")> 

' アセンブリの記述を表示します。
<Assembly: AssemblyDescription("")> 
' アセンブリの構成を表示します。
<Assembly: AssemblyConfiguration("")> 
' アセンブリを識別するために使われる文字列を表示します。
<Assembly: AssemblyCompany("Drateren And Associates")> 
' アセンブリの著作権情報を表示します。
<Assembly: AssemblyCopyright("Copyright ©Lorvolin 2019")> 
' アセンブリの商標情報を表示します。
<Assembly: AssemblyTrademark("")> 
' アセンブリの翻訳に関する情報を表示します。
<Assembly: AssemblyCulture("")> 

' COM に表示されるこのアセンブリ内の型を識別するために使われる
' ファイル名を指定するには、ComVisible 属性を True に設定します。
' また、アセンブリと COM との対話操作を無効にできます。
' 型または個々のメンバーの ComVisible 属性を、この属性より
' 優先することができます。COM の型としてこのアセンブリ内の型を
' 公開したい場合は、型に True を設定してください。
<Assembly: ComVisible(True)> 

' このプロジェクトが COM に公開される場合、次の GUID によって
' タイプ ライブラリの ID が指定されます。
<Assembly: Guid("4a22d5e3-7967-4ed5-aad9-5c04e240e8aa")> 

' アセンブリのバージョン情報は、次の 4 つの値で構成されます。
'
'      メジャー バージョン
'      マイナー バージョン
'      ビルド番号
'      Revision
'

<Assembly: AssemblyVersion("1.0.1.36")> 
<Assembly: AssemblyFileVersion("1.0.1.36")> 
<Assembly: CLSCompliant(True)>

' The tests reach the program's Friend print and export classes.
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("Lorvolin.Tests")>
