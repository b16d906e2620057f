/*
 * Declares the enumerations this assembly exposes to COM clients: two ranges of error codes, the
 * numbered event identifiers, and small option, state and result sets. Each enum carries a fixed
 * GUID through System.Runtime.InteropServices.GuidAttribute, so its identity in an exported type
 * library stays the same across rebuilds. The types hold no state and call nothing; they only fix
 * names to numbers. Those numbers are the contract, so renumbering, reordering or inserting a
 * member changes what every consumer receives. Where no value is written, C# numbers members from
 * zero in declaration order.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace WelviLia
{
	/// <summary>
	/// The GUID names this enum for COM; changing it makes it a different type to any client built
	/// against the old type library. The enum holds 175 general error codes, all negative Int32
	/// values, so the sign bit is set in each. That is the bit a COM HRESULT uses to mark failure.
	/// </summary>
	[Guid("E5846532-E91B-472F-9375-CD3D1DCB3064")]
	public enum eBelraVexErrors
	{
		/// <summary>
		/// The first and lowest code. Each following member is exactly one greater, up to
		/// -2147220329 on the last line. A new code should take -2147220328, the next free value.
		/// C# accepts two members with the same value, but Enum.ToString and Enum.GetName could
		/// then return either name for that number.
		/// </summary>
		eBelraVexError_operationnotavailableinthiscollection = -2147220503,
		eBelraVexError_foldernotempty = -2147220502,
		eBelraVexError_notsupportedforthisclassid = -2147220501,
		eBelraVexError_interfacefileversionnotfound = -2147220500,
		eBelraVexError_interfacefileversion3min = -2147220499,
		eBelraVexError_interfacefilebadpid = -2147220498,
		eBelraVexError_interfacefilebadformat = -2147220497,
		eBelraVexError_templatealreadyexistswithsamepid = -2147220496,
		eBelraVexError_stringtoolong = -2147220495,
		eBelraVexError_badselfdocformat = -2147220494,
		eBelraVexError_badresourcesstringinselfdoc = -2147220493,
		eBelraVexError_badnvselfdocformat = -2147220492,
		eBelraVexError_badresourcesstringinnvselfdoc = -2147220491,
		eBelraVexError_badnvconfigselfdocformat = -2147220490,
		eBelraVexError_badnvformatlineinxiffile = -2147220489,
		eBelraVexError_notenoughnvdefinitions = -2147220488,
		eBelraVexError_nvformatdefinitionmakeabadlength = -2147220487,
		eBelraVexError_badCPfiledeclaration = -2147220486,
		eBelraVexError_templateFileMustBeIndex0 = -2147220485,
		eBelraVexError_valueFileMustBeIndex0_1 = -2147220484,
		eBelraVexError_badconfigurationdimension = -2147220483,
		eBelraVexError_badcpassignement = -2147220482,
		eBelraVexError_badlonmarkobjectindexincp = -2147220481,
		eBelraVexError_badnetworkvariableindexincp = -2147220480,
		eBelraVexError_baddefaultvaluefornvconfig = -2147220479,
		eBelraVexError_badindex = -2147220478,
		eBelraVexError_invalidcharacter = -2147220477,
		eBelraVexError_templateused = -2147220476,
		eBelraVexError_notavailableforthestaticinterface = -2147220475,
		eBelraVexError_notvalidatehexavalue = -2147220474,
		eBelraVexError_nameofmsgtaginputcannotbechanged = -2147220473,
		eBelraVexError_projectnotopen = -2147220472,
		eBelraVexError_databaseopened = -2147220471,
		eBelraVexError_projectalreadyexists = -2147220470,
		eBelraVexError_badparameter = -2147220469,
		eBelraVexError_pathmustbeempty = -2147220468,
		eBelraVexError_notavalidpath = -2147220467,
		eBelraVexError_cannotcopysourcedatabase = -2147220466,
		eBelraVexError_cannotpreparedatabase = -2147220465,
		eBelraVexError_projectisopened = -2147220464,
		eBelraVexError_notsupported = -2147220463,
		eBelraVexError_fieldnotupdateable = -2147220462,
		eBelraVexError_unknowntransceiver = -2147220461,
		eBelraVexError_channelisused = -2147220460,
		eBelraVexError_subnetisused = -2147220459,
		eBelraVexError_defaultsubnetalreadyused = -2147220458,
		eBelraVexError_defaultsubnetislocked = -2147220457,
		eBelraVexError_cannotdefineadefaultsubnet = -2147220456,
		eBelraVexError_errorsavingdefaultsubnet = -2147220455,
		eBelraVexError_impossibleinatransaction = -2147220454,
		eBelraVexError_subnetalreadyusedbyachannel = -2147220453,
		eBelraVexError_cannotcreatedevicefromthistemplate = -2147220452,
		eBelraVexError_databaseisnotcorrect = -2147220451,
		eBelraVexError_subnetisfull = -2147220450,
		eBelraVexError_notavailableforthisobject = -2147220449,
		eBelraVexError_notavailableforanoutputnv = -2147220448,
		eBelraVexError_templatecannotbeused = -2147220447,
		eBelraVexError_errorpriorityslot = -2147220446,
		eBelraVexError_channelalreadyusethesubnet = -2147220445,
		eBelraVexError_subnetusedbyanotherchannel = -2147220444,
		eBelraVexError_subnetcannotbeusedbychannel = -2147220443,
		eBelraVexError_subnetisnotusedbythischannel = -2147220442,
		eBelraVexError_subnetmustbelongstochannel = -2147220441,
		eBelraVexError_addressalreadyused = -2147220440,
		eBelraVexError_onlyonetransactionatatime = -2147220439,
		eBelraVexError_nocurrenttransaction = -2147220438,
		eBelraVexError_internaltransactionerrorcounter = -2147220437,
		eBelraVexError_cannotbedoneinatransaction = -2147220436,
		eBelraVexError_neuronidmustbeset = -2147220435,
		eBelraVexError_fieldsbynamenotsupported = -2147220434,
		eBelraVexError_alreadyinthissubnet = -2147220433,
		eBelraVexError_alreadyinthischannel = -2147220432,
		eBelraVexError_neuronidalreadyused = -2147220431,
		eBelraVexError_unvailableforhost = -2147220430,
		eBelraVexError_objectcannotbedeleted = -2147220429,
		eBelraVexError_cannotaddmorenv = -2147220428,
		eBelraVexError_invalidnvstring = -2147220427,
		eBelraVexError_nvtypenotchangeable = -2147220426,
		eBelraVexError_unknownnvtype = -2147220425,
		eBelraVexError_typelengthtoolong = -2147220424,
		eBelraVexError_alreadyinthisfolder = -2147220423,
		eBelraVexError_invalidname = -2147220422,
		eBelraVexError_allinputnvsmustbepolledornot = -2147220421,
		eBelraVexError_nvauthflagnotcompliant = -2147220420,
		eBelraVexError_nvpriorityflagnotcompliant = -2147220419,
		eBelraVexError_nvserviceflagnotcompliant = -2147220418,
		eBelraVexError_thisnvcannotbeaddtotheconnection = -2147220417,
		eBelraVexError_nvalreadypresentinconnection = -2147220416,
		eBelraVexError_nvconstraintsdoesnotallowthis = -2147220415,
		eBelraVexError_cannotchangethisfieldifauto = -2147220414,
		eBelraVexError_oneinputandoneoutputinnvconnection = -2147220413,
		eBelraVexError_nvnotpresentintheconnection = -2147220412,
		eBelraVexError_nvalreadyconnectedtoanv = -2147220411,
		eBelraVexError_cannotchangethisifusedefault = -2147220410,
		eBelraVexError_bcandaliasforunicastnotcompliant = -2147220409,
		eBelraVexError_broadcastcannotuseacknowledge = -2147220408,
		eBelraVexError_hugegroupcannotuseacknowledge = -2147220407,
		eBelraVexError_nomoregroups = -2147220406,
		eBelraVexError_cannothavesamedeviceasdestinconnection = -2147220405,
		eBelraVexError_nomoreaddresstable = -2147220404,
		eBelraVexError_aliasarenotyetsupported = -2147220403,
		eBelraVexError_internaltransactionerror = -2147220402,
		eBelraVexError_sortnotsupported = -2147220401,
		eBelraVexError_notavailableforamacroobject = -2147220400,
		eBelraVexError_badcollectiondescriptor = -2147220399,
		eBelraVexError_supportonlyforaselectioncollection = -2147220398,
		eBelraVexError_operationdonebuterroronnetwork = -2147220397,
		eBelraVexError_connectednvcannotbedeleted = -2147220396,
		eBelraVexError_atleastoneboundnvininterface = -2147220395,
		eBelraVexError_errorprojectsfileformat = -2147220394,
		eBelraVexError_errorsavingprojectsfile = -2147220393,
		eBelraVexError_atleastoneboundnvindevice = -2147220392,
		eBelraVexError_projectdirectoryuniquebyproject = -2147220391,
		eBelraVexError_networkinterfaceusedbyaproject = -2147220390,
		eBelraVexError_projectisalreadyopened = -2147220389,
		eBelraVexError_mustbeattachtonetworktest = -2147220388,
		eBelraVexError_mustbeattachtonetworkfull = -2147220387,
		eBelraVexError_unknownCPaccessmode = -2147220386,
		eBelraVexError_constantCPcannotbechanged = -2147220385,
		eBelraVexError_devicemustbecommissioned = -2147220384,
		eBelraVexError_notavailableforacloneproject = -2147220383,
		eBelraVexError_notavailableforathreadedserver = -2147220382,
		eBelraVexError_invalidprojectidentifier = -2147220381,
		eBelraVexError_mustbemarkedtoenablethisoperation = -2147220380,
		eBelraVexError_availableonlyforconfignv = -2147220379,
		eBelraVexError_badnvaddressformat = -2147220378,
		eBelraVexError_badnvaddressfoldernotfound = -2147220377,
		eBelraVexError_badnvaddressdevicenotfound = -2147220376,
		eBelraVexError_badnvaddressinterfacenotfound = -2147220375,
		eBelraVexError_badnvaddresslmnotfound = -2147220374,
		eBelraVexError_badnvaddressnvnotfound = -2147220373,
		eBelraVexError_projectopenedwithanotherinterface = -2147220372,
		eBelraVexError_notsupportedinaselectioncollection = -2147220371,
		eBelraVexError_notavailableforthisnvdirection = -2147220370,
		eBelraVexError_availableonlyformacro = -2147220369,
		eBelraVexError_classedextensionmustbenegativevalue = -2147220368,
		eBelraVexError_thisclassedextensionisreserved = -2147220367,
		eBelraVexError_typeapplicationkeyisinvalid = -2147220366,
		eBelraVexError_onlyonedeviceforthisclipboardoperation = -2147220365,
		eBelraVexError_FTPnotsupportedforthisdevice = -2147220364,
		eBelraVexError_notavailablefortheclientmode = -2147220363,
		eBelraVexError_scaninstalldevicesmustbetrue = -2147220362,
		eBelraVexError_nofoldercanbeusedforthescan = -2147220361,
		eBelraVexError_deviceslimitisreached = -2147220360,
		eBelraVexError_incorrectprogramfile = -2147220359,
		eBelraVexError_programfilenotfound = -2147220358,
		eBelraVexError_xiffilenotfound = -2147220357,
		eBelraVexError_programfileformatunknown = -2147220356,
		eBelraVexError_programfileformatnotsupported = -2147220355,
		eBelraVexError_piddiffinprogramfile = -2147220354,
		eBelraVexError_extractinginfosfromxif = -2147220353,
		eBelraVexError_pidxifdifferentpidnxe = -2147220352,
		eBelraVexError_modelnotcorrect = -2147220351,
		eBelraVexError_firmwarenotcorrect = -2147220350,
		eBelraVexError_settingsnotavailableforsingleconnnv = -2147220349,
		eBelraVexError_bcsubnetonlyifsamesubnet = -2147220348,
		eBelraVexError_nomorefreeselector = -2147220347,
		eBelraVexError_groupisalreadyused = -2147220346,
		eBelraVexError_nofreealias = -2147220345,
		eBelraVexError_cannotchangesubnetbecauseofconn = -2147220344,
		eBelraVexError_cannotchangechannelbecauseofconn = -2147220343,
		eBelraVexError_nvalreadyconnected = -2147220342,
		eBelraVexError_nvlengthisnotcompliantwithconn = -2147220341,
		eBelraVexError_cannotaddnvbecauseofackservice = -2147220340,
		eBelraVexError_cannotchangebcbecauseofdefaultservice = -2147220339,
		eBelraVexError_notavailablefordiscovereddevice = -2147220338,
		eBelraVexError_availableonlyindiscovereddevices = -2147220337,
		eBelraVexError_badcustomeridentifier = -2147220336,
		eBelraVexError_customeridentifiernotset = -2147220335,
		eBelraVexError_cannotreachhardkey = -2147220334,
		eBelraVexError_scancancelled = -2147220333,
		eBelraVexError_atleastonedevicenotrestored = -2147220332,
		eBelraVexError_asynchronousoperationisworking = -2147220331,
		eBelraVexError_alloutputnvsmustbepolledornot = -2147220330,
		/// <summary>
		/// The last general code. The network error range starts at -2147219503, 826 above this
		/// value, so 825 numbers remain free between the two ranges before they would collide.
		/// </summary>
		eBelraVexError_polledoutputnvboundonlytopolledinputnv = -2147220329
	}

	/// <summary>
	/// The GUID gives the event enum a fixed COM identity. Every member below has an explicit
	/// value, so moving a line does not renumber it. Only adding a member without a value, or
	/// changing one, does.
	/// </summary>
	[Guid("3BA23A69-2E1B-4614-A3EF-5BE5B3BA79C9")]
	public enum eBelraVexEvents
	{
		/// <summary>
		/// Values are explicit and consecutive from 0 to 32. Handlers on the client side switch on
		/// these numbers, so add new events at the end with the next number. The first and the two
		/// discovered-device members use the prefix eBelraVexEvent_ instead of eBelraVexEvents_; code
		/// must use these names as they stand.
		/// </summary>
		eBelraVexEvent_addedobject = 0,
		eBelraVexEvents_removedobject = 1,
		eBelraVexEvents_devicestate = 2,
		eBelraVexEvents_idle = 3,
		eBelraVexEvents_changename = 4,
		eBelraVexEvents_changenvtypeofconnection = 5,
		eBelraVexEvents_nvofconnection = 6,
		eBelraVexEvents_macrotrace = 7,
		eBelraVexEvents_macrotraceerror = 8,
		eBelraVexEvents_devicechangeplace = 9,
		eBelraVexEvents_servicepin = 10,
		eBelraVexEvents_advancement = 11,
		eBelraVexEvents_attachment = 12,
		eBelraVexEvents_DSvalueEvents = 13,
		eBelraVexEvents_DSitem = 14,
		eBelraVexEvents_fetchvalue = 15,
		eBelraVexEvents_receivemessage = 16,
		eBelraVexEvents_changeneuronid = 17,
		eBelraVexEvents_filetransferadvancement = 18,
		eBelraVexEvents_filetransferwindowerrors = 19,
		eBelraVexEvents_scanignoredevice = 20,
		eBelraVexEvents_scanselectingdevice = 21,
		eBelraVexEvents_scanaddingdevice = 22,
		eBelraVexEvents_scanidle = 23,
		eBelraVexEvents_detaildownload = 24,
		eBelraVexEvents_connectionobjects = 25,
		eBelraVexEvent_adddiscovereddevice = 26,
		eBelraVexEvent_removediscovereddevice = 27,
		eBelraVexEvents_convertdatabase = 28,
		eBelraVexEvents_endofasynchronousdownload = 29,
		eBelraVexEvents_endofasynchronousreadfile = 30,
		eBelraVexEvents_endofasynchronouswritefile = 31,
		eBelraVexEvents_scanerrorondevice = 32
	}

	/// <summary>
	/// Implicit values run notsupported = 0, FTP = 1, DMA = 2. A field left at its default
	/// therefore reads as notsupported.
	/// </summary>
	[Guid("C4860687-0E90-4163-8D95-0A965DA9CF60")]
	public enum eBelraVexFileProtocolMode
	{
		eBelraVexFileProtocolMode_notsupported,
		eBelraVexFileProtocolMode_FTP,
		eBelraVexFileProtocolMode_DMA
	}

	/// <summary>
	/// Values are readwrite = 0, read = 1, write = 2. These are separate choices, not bits: read |
	/// write gives 3, which matches no member, and it is not readwrite.
	/// </summary>
	[Guid("943DD07B-05D7-4C11-AA01-DC5C584C0B9D")]
	public enum eBelraVexFileRandomAccess
	{
		eBelraVexFileRandomAccess_readwrite,
		eBelraVexFileRandomAccess_read,
		eBelraVexFileRandomAccess_write
	}

	/// <summary>
	/// Values are no = 0, ontransfer = 1, onopen = 2. Zero is no, so an uninitialised variable
	/// reads as eBelraVexFileTransferDSPause_no.
	/// </summary>
	[Guid("0FD88F28-8317-417E-B061-B02E4A3909A7")]
	public enum eBelraVexFileTransferDSPause
	{
		eBelraVexFileTransferDSPause_no,
		eBelraVexFileTransferDSPause_ontransfer,
		eBelraVexFileTransferDSPause_onopen
	}

	/// <summary>
	/// Values are endidle = 0 and then the two intializing members at 1 and 2. The spelling
	/// intializing is part of the member names and must be used as written.
	/// </summary>
	[Guid("F9A95DB5-4F9A-49E5-8C45-01B9CD99349B")]
	public enum eBelraVexIdle
	{
		eBelraVexIdle_endidle,
		eBelraVexIdle_intializing_device,
		eBelraVexIdle_intializing_updatingbounddevices
	}


	/// <summary>
	/// Four members numbered implicitly: ack = 0, rpt = 1, unack = 2, request = 3. Inserting a
	/// member before request would shift its number.
	/// </summary>
	[Guid("74A1EF2D-71C1-4A5A-881F-F5F70B0CBD8E")]
	public enum eBelraVexLontalkService
	{
		eBelraVexLontalkService_ack,
		eBelraVexLontalkService_rpt,
		eBelraVexLontalkService_unack,
		eBelraVexLontalkService_request
	}

	/// <summary>
	/// Two states, notinstalled = 0 and installed = 1. The default value of the type is
	/// notinstalled.
	/// </summary>
	[Guid("926119AA-0392-451C-A73E-7D074D7D3AE2")]
	public enum eBelraVexMacroInstall
	{
		eBelraVexMacroInstall_notinstalled,
		eBelraVexMacroInstall_installed
	}

	/// <summary>
	/// Values are permanent = 0, stationnary = 1, mobile = 2. The spelling stationnary is the
	/// member name as declared.
	/// </summary>
	[Guid("FCA564AF-A0CE-431B-95A5-E8D164E6A65C")]
	public enum eBelraVexNetworkCheckType
	{
		eBelraVexNetworkCheckType_permanent,
		eBelraVexNetworkCheckType_stationnary,
		eBelraVexNetworkCheckType_mobile
	}

	/// <summary>
	/// The GUID fixes this enum's COM identity. It holds 60 network error codes, also negative
	/// Int32 values. They sit in their own block, apart from eBelraVexErrors.
	/// </summary>
	[Guid("0108FFB7-5A98-4E7F-8155-CDA8131014F7")]
	public enum eBelraVexNetworkErrors
	{
		/// <summary>
		/// The lowest network code, exactly 1000 above the first value of eBelraVexErrors. Each
		/// member below is one greater than the previous.
		/// </summary>
		eBelraVexNetworkErrors_networkdatabaseerror = -2147219503,
		eBelraVexNetworkErrors_cannotopennetworkinterfacedriver = -2147219502,
		eBelraVexNetworkErrors_erroraccessingnetworkinterface = -2147219501,
		eBelraVexNetworkErrors_impossiblewithoutaninterface = -2147219500,
		eBelraVexNetworkErrors_cannotcommunicatewithdevice = -2147219499,
		eBelraVexNetworkErrors_programidisnotcorrect = -2147219498,
		eBelraVexNetworkErrors_neuronmodelisnotcorrect = -2147219497,
		eBelraVexNetworkErrors_firmwareisnotcorrect = -2147219496,
		eBelraVexNetworkErrors_erroraccessingdomaintable = -2147219495,
		eBelraVexNetworkErrors_erroraccessingaddresstable = -2147219494,
		eBelraVexNetworkErrors_errorupdatingconfigurationtable = -2147219493,
		eBelraVexNetworkErrors_errorupdatingnvconfig = -2147219492,
		eBelraVexNetworkErrors_errorfetchingnv = -2147219491,
		eBelraVexNetworkErrors_errorfetchingfiledirectoryvariable = -2147219490,
		eBelraVexNetworkErrors_errorreadingmemoryforCP = -2147219489,
		eBelraVexNetworkErrors_errorwritingmemoryforCP = -2147219488,
		eBelraVexNetworkErrors_CPvaluefilenotfound = -2147219487,
		eBelraVexNetworkErrors_CPconstantvaluefilenotfound = -2147219486,
		eBelraVexNetworkErrors_CPfiletooshort = -2147219485,
		eBelraVexNetworkErrors_errorupdatingnv = -2147219484,
		eBelraVexNetworkErrors_undefinedobjrequestnv = -2147219483,
		eBelraVexNetworkErrors_undefinedobjstatusnv = -2147219482,
		eBelraVexNetworkErrors_errorreadingobjectstatus = -2147219481,
		eBelraVexNetworkErrors_test_nocomm = -2147219480,
		eBelraVexNetworkErrors_test_nocommSN = -2147219479,
		eBelraVexNetworkErrors_test_nocommNID = -2147219478,
		eBelraVexNetworkErrors_test_incorrectNID = -2147219477,
		eBelraVexNetworkErrors_test_baddomain = -2147219476,
		eBelraVexNetworkErrors_test_badstate = -2147219475,
		eBelraVexNetworkErrors_badcpfileindex = -2147219474,
		eBelraVexNetworkErrors_invalidnumberoffiles = -2147219473,
		eBelraVexNetworkErrors_errorwritingnci = -2147219472,
		eBelraVexNetworkErrors_errorsettingdevicestate = -2147219471,
		eBelraVexNetworkErrors_cannotcreateatemplatefromarouter = -2147219470,
		eBelraVexNetworkErrors_nonetworkvariablestructure = -2147219469,
		eBelraVexNetworkErrors_errorreadingnvnullterminatedstring = -2147219468,
		eBelraVexNetworkErrors_errorreadingmemorynullterminatedstring = -2147219467,
		eBelraVexNetworkErrors_errorgettingnumberoffiles = -2147219466,
		eBelraVexNetworkErrors_errorgettingfileinformation = -2147219465,
		eBelraVexNetworkErrors_errorreadingfile = -2147219464,
		eBelraVexNetworkErrors_errorwritingfile = -2147219463,
		eBelraVexNetworkErrors_erroropeningfile = -2147219462,
		eBelraVexNetworkErrors_errorclosingfile = -2147219461,
		eBelraVexNetworkErrors_errorgettingFTPnvconfig = -2147219460,
		eBelraVexNetworkErrors_errorreadingbuffersconfiguration = -2147219459,
		eBelraVexNetworkErrors_errorwritingbuffersconfiguration = -2147219458,
		eBelraVexNetworkErrors_errorchanginglocaldomainforscan = -2147219457,
		eBelraVexNetworkErrors_errorinnxefile = -2147219456,
		eBelraVexNetworkErrors_errorapplyingpatch = -2147219455,
		eBelraVexNetworkErrors_errordownloaderrwrite = -2147219454,
		eBelraVexNetworkErrors_errorchecksumrecalculate = -2147219453,
		eBelraVexNetworkErrors_errorclearingaddresstable = -2147219452,
		eBelraVexNetworkErrors_errorupdatingaliasconfig = -2147219451,
		eBelraVexNetworkErrors_deviceisapplicationless = -2147219450,
		eBelraVexNetworkErrors_differentselfdocumentation = -2147219449,
		eBelraVexNetworkErrors_differentnumberofnetworkvariables = -2147219448,
		eBelraVexNetworkErrors_differenttypeofnetworkvariables = -2147219447,
		eBelraVexNetworkErrors_differentselfdocofnetworkvariables = -2147219446,
		eBelraVexNetworkErrors_differentlengthofcpvaluefile = -2147219445,
		/// <summary>
		/// The last network code. A new network error should take -2147219443 so the block stays
		/// consecutive.
		/// </summary>
		eBelraVexNetworkErrors_differentlengthofcpvaluefileconst = -2147219444
	}

	/// <summary>
	/// Every member has an explicit value from 1 to 23, one apart. No member is 0, so
	/// default(eBelraVexNetworkUpdate) matches no name, and Enum.IsDefined returns false for it.
	/// </summary>
	[Guid("D18292B7-0A5D-43BE-85D3-1317E3D82F26")]
	public enum eBelraVexNetworkUpdate
	{
		/// <summary>
		/// Numbering starts at 1, not 0. Code that switches on these values cannot treat 0 as a
		/// valid update kind.
		/// </summary>
		eBelraVexNetworkUpdate_changedeviceconfiguration = 1,
		eBelraVexNetworkUpdate_changedomainid = 2,
		eBelraVexNetworkUpdate_changeauthkey = 3,
		eBelraVexNetworkUpdate_changeauthkeyenabled = 4,
		eBelraVexNetworkUpdate_changeintfcdomainindex = 5,
		eBelraVexNetworkUpdate_changedeviceaddress = 6,
		eBelraVexNetworkUpdate_installdevice = 7,
		eBelraVexNetworkUpdate_uninstalldevice = 8,
		eBelraVexNetworkUpdate_changedevicechannel = 9,
		eBelraVexNetworkUpdate_addnv = 10,
		eBelraVexNetworkUpdate_removenv = 11,
		eBelraVexNetworkUpdate_changenvtype = 12,
		eBelraVexNetworkUpdate_changedeviceaddressentry = 13,
		eBelraVexNetworkUpdate_changenvconfiguration = 14,
		eBelraVexNetworkUpdate_senddevicestatetoclient = 15,
		eBelraVexNetworkUpdate_sendlonmarkobjectcommand = 16,
		eBelraVexNetworkUpdate_setCPvalue = 17,
		eBelraVexNetworkUpdate_setDeviceState = 18,
		eBelraVexNetworkUpdate_downloadconfiguration = 19,
		eBelraVexNetworkUpdate_setdevicebuffers = 20,
		eBelraVexNetworkUpdate_downloaddevice = 21,
		eBelraVexNetworkUpdate_changealiasconfiguration = 22,
		eBelraVexNetworkUpdate_setRawDeviceState = 23
	}

	/// <summary>
	/// The values are not consecutive: 0, then 8 through 13, then 254 and 255. All fit in one byte.
	/// Code that converts a number to this enum should check it with Enum.IsDefined, because a byte
	/// such as 1 or 7 casts without error yet names no member.
	/// </summary>
	[Guid("734F38F5-77B5-494A-9A67-92E2B0B87B35")]
	public enum eBelraVexNeuronModel
	{
		eBelraVexNeuronModel_3150 = 0,
		eBelraVexNeuronModel_3120 = 8,
		eBelraVexNeuronModel_3120E1 = 9,
		eBelraVexNeuronModel_3120E2 = 10,
		eBelraVexNeuronModel_3120E3 = 11,
		eBelraVexNeuronModel_3120A20 = 12,
		eBelraVexNeuronModel_3120E5 = 13,
		/// <summary>
		/// The two top byte values, 254 and 255, are taken by host and undefined. A new model value
		/// cannot use them.
		/// </summary>
		eBelraVexNeuronModel_host = 254,
		eBelraVexNeuronModel_undefined = 255
	}

	/// <summary>
	/// Values are conflictselector = 0 and forceunicast = 1. The default is conflictselector.
	/// </summary>
	[Guid("5AD62D49-6171-4791-8A07-56C998A52B14")]
	public enum eBelraVexNvConnAlias
	{
		eBelraVexNvConnAlias_conflictselector,
		eBelraVexNvConnAlias_forceunicast
	}
	
	/// <summary>
	/// Each member is a distinct power of two from 1 to 128, so options can be combined with
	/// bitwise OR and tested with AND. For example, useDefaultService | useDefaultPriority is 1 +
	/// 64 = 65, and (65 &amp; 64) != 0 shows that priority is set. The enum has no FlagsAttribute,
	/// so ToString on a combined value like 65 returns "65" rather than the member names.
	/// </summary>
	[Guid("A9686C9A-E049-4A64-AEB1-26F75286684C")]
	public enum eBelraVexNvConnOption
	{
		/// <summary>
		/// Bit 0. A new option must take the next unused power of two, 256, so it never overlaps an
		/// existing bit. The member named with RepeatTimert keeps that spelling.
		/// </summary>
		eBelraVexNvConnOption_useDefaultService = 1,
		eBelraVexNvConnOption_useDefaultReceiveTimer = 2,
		eBelraVexNvConnOption_useDefaultRetriesCount = 4,
		eBelraVexNvConnOption_useDefaultRepeatTimert = 8,
		eBelraVexNvConnOption_useDefaultTransmitTimer = 16,
		eBelraVexNvConnOption_useDefaultAuthentication = 32,
		eBelraVexNvConnOption_useDefaultPriority = 64,
		eBelraVexNvConnOption_useDefaultGroupId = 128
	}

	/// <summary>
	/// Values are input = 0 and output = 1. The default of the type is input.
	/// </summary>
	[Guid("40BA2EE7-100E-45AF-BF24-68453A6A90EA")]
	public enum eBelraVexNvDirection
	{
		eBelraVexNvDirection_input,
		eBelraVexNvDirection_output
	}

	/// <summary>
	/// Sixteen members numbered implicitly from RQ_NORMAL = 0 to RQ_PROGRAM = 15. Their order is
	/// their value, so inserting one in the middle renumbers every member after it.
	/// </summary>
	[Guid("BAFC8D8D-7535-43DD-A275-586A93678AFE")]
	public enum eBelraVexObjectCde
	{
		eBelraVexObjectCde_RQ_NORMAL,
		eBelraVexObjectCde_RQ_DISABLED,
		eBelraVexObjectCde_RQ_UPDATE_STATUS,
		eBelraVexObjectCde_RQ_SELF_TEST,
		eBelraVexObjectCde_RQ_UPDATE_ALARM,
		eBelraVexObjectCde_RQ_REPORT_MASK,
		eBelraVexObjectCde_RQ_OVERRIDE,
		eBelraVexObjectCde_RQ_ENABLE,
		eBelraVexObjectCde_RQ_RMV_OVERRIDE,
		eBelraVexObjectCde_RQ_CLEAR_STATUS,
		eBelraVexObjectCde_RQ_CLEAR_ALARM,
		eBelraVexObjectCde_RQ_ALARM_NOTIFY_ENABLED,
		eBelraVexObjectCde_RQ_ALARM_NOTIFY_DISABLED,
		eBelraVexObjectCde_RQ_MANUAL_CTRL,
		eBelraVexObjectCde_RQ_REMOTE_CTRL,
		eBelraVexObjectCde_RQ_PROGRAM
	}

	/// <summary>
	/// The members use the prefix ePhaseAdvancement_ rather than eBelraVex; code must use them as
	/// written. Values are start = 0, value = 1, end = 2.
	/// </summary>
	[Guid("7DEE4C99-4555-4A5B-851F-49A03B8AD349")]
	public enum eBelraVexPhaseAdvancement
	{
		ePhaseAdvancement_start,
		ePhaseAdvancement_value,
		ePhaseAdvancement_end
	}


	/// <summary>
	/// Values are asis = 0, opposite = 1, polled = 2, notpolled = 3. A zero value therefore means
	/// asis.
	/// </summary>
	[Guid("1951D95F-F4A0-49D7-A174-C30903FA9316")]
	public enum eBelraVexPollStatusNv
	{
		eBelraVexPollStatusNv_asis,
		eBelraVexPollStatusNv_opposite,
		eBelraVexPollStatusNv_polled,
		eBelraVexPollStatusNv_notpolled
	}

	/// <summary>
	/// Quality values are uncertain = 0, good = 1, bad = 2. Only the first member is explicit; the
	/// other two follow it. An unset quality reads as uncertain, not as good.
	/// </summary>
	[Guid("A1CED455-6E01-406B-9482-912CF78A3AE2")]
	public enum eBelraVexQuality
	{
		eBelraVexQuality_uncertain = 0,
		eBelraVexQuality_good,
		eBelraVexQuality_bad
	}
	
	/// <summary>
	/// Values are powerup = 0, external = 1, watchdog = 2, software = 3, cleared = 4. All are
	/// implicit, so order defines the number.
	/// </summary>
	[Guid("4C15910F-BFC1-418C-80F4-773039AF3D9C")]
	public enum eBelraVexResetCause
	{
		eBelraVexResetCause_powerup,
		eBelraVexResetCause_external,
		eBelraVexResetCause_watchdog,
		eBelraVexResetCause_software,
		eBelraVexResetCause_cleared
	}


	/// <summary>
	/// succeed is 0 and the ten error results take 1 through 10 in declaration order. A nonzero
	/// value therefore means the asynchronous download did not succeed.
	/// </summary>
	[Guid("6BA9CE64-B720-466B-96F8-D9CB21CDF125")]
	public enum eBelraVexResultAsyncDownload
	{
		eBelraVexResultAsyncDownload_succeed,
		eBelraVexResultAsyncDownload_internalerror,
		eBelraVexResultAsyncDownload_cannotcommunicate,
		eBelraVexResultAsyncDownload_badnxeformatfile,
		eBelraVexResultAsyncDownload_errorreadingnxefile,
		eBelraVexResultAsyncDownload_badnxeformat,
		eBelraVexResultAsyncDownload_errorchecksumrecalculate,
		eBelraVexResultAsyncDownload_errorwritememory,
		eBelraVexResultAsyncDownload_errorclearingaddresstable,
		eBelraVexResultAsyncDownload_errorupdatingnvconfig,
		eBelraVexResultAsyncDownload_errorupdatingaliasconfig
	}

	/// <summary>
	/// done is 0; errReadingFile is 1 and errWritingFile is 2.
	/// </summary>
	[Guid("C6033C45-67FE-415E-B170-36C478D08CD4")]
	public enum eBelraVexResultAsyncOperation
	{
		eBelraVexResultAsyncOperation_done,
		eBelraVexResultAsyncOperation_errReadingFile,
		eBelraVexResultAsyncOperation_errWritingFile
	}

	/// <summary>
	/// All seven values are explicit, from 0 to 6. Reordering the lines keeps their numbers, and a
	/// new reason should take 7.
	/// </summary>
	[Guid("63AA6E98-7F8F-4FDB-AA7F-05BE3C84CD8B")]
	public enum eBelraVexScanDeviceIgnored
	{
		eBelraVexScanDeviceIgnored_neuronidalreadypresent = 0,
		eBelraVexScanDeviceIgnored_addressalreadyused = 1,
		eBelraVexScanDeviceIgnored_subnetisreserved = 2,
		eBelraVexScanDeviceIgnored_errorgettingdevicesettings = 3,
		eBelraVexScanDeviceIgnored_devicemustbeconfiguredonline = 4,
		eBelraVexScanDeviceIgnored_devicesnumberlimitreached = 5,
		eBelraVexScanDeviceIgnored_errorupdatingdomainentry = 6
	}

	/// <summary>
	/// Values are id = 0, name = 1, groupId = 2, lonindex = 3, aliasNumber = 4. The default sort is
	/// id.
	/// </summary>
	[Guid("EB384A0A-9E6A-40B4-BC63-91FBF10E901E")]
	public enum eBelraVexSort
	{
		eBelraVexSort_id,
		eBelraVexSort_name,
		eBelraVexSort_groupId,
		eBelraVexSort_lonindex,
		eBelraVexSort_aliasNumber
	}

	/// <summary>
	/// Values are frominterfacefile = 0 and fromnetwork = 1.
	/// </summary>
	[Guid("D0CB29B9-AC0C-498C-BA79-8CB7133BAD7C")]
	public enum eBelraVexTemplateSource
	{
		eBelraVexTemplateSource_frominterfacefile,
		eBelraVexTemplateSource_fromnetwork
	}

	/// <summary>
	/// The numbering has a gap. notSpecified = 0, singleEnded = 1 and specialPurpose = 2 are
	/// implicit, then differential is explicitly 5. Values 3 and 4 match no member.
	/// </summary>
	[Guid("A30EA505-FEE2-4BD0-85EF-18F9C8D03BCB")]
	public enum eBelraVexTransIntfcType
	{
		eBelraVexTransIntfcType_notSpecified,
		eBelraVexTransIntfcType_singleEnded,
		eBelraVexTransIntfcType_specialPurpose,
		/// <summary>
		/// Because of this explicit 5, a member added after it without a value would become 6, not
		/// 3.
		/// </summary>
		eBelraVexTransIntfcType_differential = 5
	}

	/// <summary>
	/// Values are false = 0, true = 1, default = 2. default(eBelraVexTriState) is therefore
	/// eBelraVexTriState_false, not eBelraVexTriState_default, so an uninitialised field does not
	/// select the default member.
	/// </summary>
	[Guid("89596EDE-2C5A-49A4-9286-318612237925")]
	public enum eBelraVexTriState
	{
		eBelraVexTriState_false,
		eBelraVexTriState_true,
		eBelraVexTriState_default
	}

	/// <summary>
	/// The members use the prefix eTypeAdvancement_ and must be named as written. Values run from
	/// attachment = 0 to downloadingprogram = 5 in declaration order.
	/// </summary>
	[Guid("D4FD8253-3DBD-4E68-B5B3-7905BEDE04DD")]
	public enum eBelraVexTypeAdvancement
	{
		eTypeAdvancement_attachment,
		eTypeAdvancement_installdevice,
		eTypeAdvancement_downloadcps,
		eTypeAdvancement_loadtemplate,
		eTypeAdvancement_uploadcps,
		eTypeAdvancement_downloadingprogram
	}
	
	/// <summary>
	/// Only the first member is explicit, genericclient = 1. The rest follow as 2 through 8, ending
	/// with localprotectionkey = 8. No member is 0, so default(eBelraVexTypeApplication) names no
	/// application.
	/// </summary>
	[Guid("06FFF24A-E60D-4F02-8B06-0DCFC4972CA7")]
	public enum eBelraVexTypeApplication
	{
		eBelraVexTypeApplication_genericclient = 1,
		eBelraVexTypeApplication_nlstartmaker,
		eBelraVexTypeApplication_nlstartopc,
		eBelraVexTypeApplication_nlstartutil,
		eBelraVexTypeApplication_LOOMserverbrowser,
		eBelraVexTypeApplication_oem64notinstall,
		eBelraVexTypeApplication_nlutilities,
		eBelraVexTypeApplication_localprotectionkey
	}

	/// <summary>
	/// Values are nv = 0 and ftp = 1. The default of the type is nv.
	/// </summary>
	[Guid("7FE9C21F-FE25-4661-97B8-AAA81F03BB32")]
	public enum eBelraVexTypeConfiguration
	{
		eBelraVexTypeConfiguration_nv,
		eBelraVexTypeConfiguration_ftp
	}
}
