/*
 * Declares five enumerations, each tagged with a fixed GUID through GuidAttribute so the type
 * keeps a stable identity when exposed to COM. The verify-interface enum uses power-of-two values
 * that can be combined with bitwise OR; the other four count up from zero.
 */
namespace WelviLia
{
    using System.Runtime.InteropServices;
    using Microsoft.Vbe.Interop;
    
    
    [GuidAttribute("EFE70E27-DC3B-41C4-BF34-869A6C27FB06")]
    public enum eBelraVexTypeObjectConfiguration
    {
        /// <summary>
        /// Members take the default values 0, 1 and 2, so default(eBelraVexTypeObjectConfiguration)
        /// is the device member.
        /// </summary>
        eBelraVexTypeObjectConfiguration_device,

        eBelraVexTypeObjectConfiguration_lmobject,

        eBelraVexTypeObjectConfiguration_nv,
    }

    [GuidAttribute("6C438AA2-7538-46AC-8B01-BB350A624BEA")]
    public enum eBelraVexUploadCP
    {
        eBelraVexUploadCP_none,

        eBelraVexUploadCP_todefault,

        eBelraVexUploadCP_tospecific,
    }

    [GuidAttribute("2E9A286E-70C4-4E21-8CFA-D25D4424DA74")]
    public enum eBelraVexVerifyInterface
    {
        // Verify Program ID match
        eBelraVexVerifyInterface_programID = 1,

        // Verify Firmware version and Model match
        eBelraVexVerifyInterface_modelfirmware = 2,

        // Verify Device Self Documentation string
        eBelraVexVerifyInterface_deviceselfdoc = 4,

        // Verify Number of NVs match
        eBelraVexVerifyInterface_numberofnvs = 8,

        // Verify Type of NVs match
        eBelraVexVerifyInterface_typeofnvs = 16,

        /// <summary>
        /// Value 32 takes its own bit, so for example 1 | 8 | 32 = 41 selects three checks.
        /// </summary>
        eBelraVexVerifyInterface_nvselfdoc = 32,

        /// <summary>
        /// Value 64 is the highest bit; all seven flags together sum to 127.
        /// </summary>
        eBelraVexVerifyInterface_cpvaluefilelength = 64,
    }

    [GuidAttribute("A259BD39-4FBD-44F1-8AD6-2597474E078E")]
    public enum eBelraVexVerifyInterfaceResult
    {
        /// <summary>
        /// These results are plain sequential values, success 0 through cpvaluefilelengthconst 10,
        /// not bits, so one value cannot combine several results.
        /// </summary>
        eBelraVexVerifyInterfaceResult_success,
        eBelraVexVerifyInterfaceResult_programID,
        eBelraVexVerifyInterfaceResult_firmware,
        eBelraVexVerifyInterfaceResult_model,
        eBelraVexVerifyInterfaceResult_deviceselfdoc,
        eBelraVexVerifyInterfaceResult_numberofnvs,
        eBelraVexVerifyInterfaceResult_typeofnvs,
        eBelraVexVerifyInterfaceResult_nvselfdoc,
        eBelraVexVerifyInterfaceResult_applicationless,
        eBelraVexVerifyInterfaceResult_cpvaluefilelength,
        eBelraVexVerifyInterfaceResult_cpvaluefilelengthconst,
    }

    [GuidAttribute("2138C169-A648-4B79-A19D-CDF50DD0BF04")]
    public enum eBelraVexWakeupPinDir
    {
        /// <summary>
        /// Input is 0 and output is 1, so an unset value reads as input.
        /// </summary>
        eBelraVexWakeupPinDir_input,
        eBelraVexWakeupPinDir_output,
    }
}
