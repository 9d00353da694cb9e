Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports System.Resources
Imports System.Runtime.CompilerServices
Imports SytaVan.StringProtection

Namespace My.Resources
'''<summary>
'''  Classe di risorse fortemente tipizzata per la ricerca di stringhe localizzate e così via.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
 System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module Resources
	
	Private resourceMan As Global.System.Resources.ResourceManager
	
	Private resourceCulture As Global.System.Globalization.CultureInfo
	
	'''<summary>
	'''  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
	'''</summary>
	<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
		Get
			If Object.ReferenceEquals(resourceMan, Nothing) Then
				Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(StringTable.Decoder.Lookup(0), GetType(Resources).Assembly)
				resourceMan = temp
			End If
			Return resourceMan
		End Get
	End Property
	
	'''<summary>
	'''  Esegue l'override della proprietà CurrentUICulture del thread corrente per tutte le
	'''  ricerche di risorse eseguite utilizzando questa classe di risorse fortemente tipizzata.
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
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property _2K_ChkN() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("2K_ChkN", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property _2K_ChkY() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("2K_ChkY", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property _4K_ChkN() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("4K_ChkN", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property _4K_ChkY() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("4K_ChkY", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property _720P_GrdN() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("720P_GrdN", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property _720P_GrdY() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("720P_GrdY", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property _check_neroowner() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("_check_neroowner", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property _check_verdeowner() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("_check_verdeowner", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property ambiente_32x32_png() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(52), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property arrow_white() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(76), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property Attesa() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("Attesa", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property BACKGROUND_16x16_png() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(96), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property BACKGROUND_32x32_png() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(110), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property BACKGROUND_stat() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(130), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property BlackChangeConditions() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("BlackChangeConditions", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property CHECK_ICO_BIG() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("CHECK_ICO_BIG", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property CHECK_ICO_SMALL() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("CHECK_ICO_SMALL", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property eml_16x16_png() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(150), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property Emoticons_16x16() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(162), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property iconfinder_Sort_Ascending_64() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("iconfinder_Sort_Ascending_64", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property iconfinder_Sort_Descending_64() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("iconfinder_Sort_Descending_64", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property Immagine_WEB() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(180), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property infocert_logo() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(198), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Errore.
	'''</summary>
	Friend ReadOnly Property menuErrore() As String
		Get
			Return ResourceManager.GetString("menuErrore", resourceCulture)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata.
	'''</summary>
	Friend ReadOnly Property no_wrap() As String
		Get
			Return ResourceManager.GetString(StringTable.Decoder.Lookup(214), resourceCulture)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property pdf_reader() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(250), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property quadrato_qd_ms() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("quadrato_qd_ms", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property quadrato_sq_ms() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("quadrato_sq_ms", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property Sfondo() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject("Sfondo", resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property splash() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(268), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
	
	'''<summary>
	'''  Cerca una risorsa localizzata di tipo System.Drawing.Bitmap.
	'''</summary>
	Friend ReadOnly Property Sprite() As System.Drawing.Bitmap
		Get
			Dim obj As Object = ResourceManager.GetObject(StringTable.Decoder.Lookup(284), resourceCulture)
			Return CType(obj,System.Drawing.Bitmap)
		End Get
	End Property
End Module
End Namespace
