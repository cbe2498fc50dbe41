/*
 * Exposes a read-only external thread feature extending IADPartFeature: its diameters, thread
 * length, chamfer flag, and callout text in plain and rich text forms. Every member is get-only.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [Guid("4293C34F-8D37-4dfe-B410-6BDE754211B4"), InterfaceType(ComInterfaceType.InterfaceIsDual), ComVisible(true), Description("IADExternalThreadFeature interface")]
    public interface IADExternalThreadFeature : IADPartFeature
    {
        /// <summary>
        /// MajorDiameter is a plain double, while MinorDiameter and ThreadLength come back as
        /// IADParameter objects, so only those two expose parameter data.
        /// </summary>
        [DispId(1), Description("Returns the major diameter of the external thread feature.")]
        double MajorDiameter { get; }

        [DispId(2), Description("Returns the IADParameter which defines the minor diameter of this external thread feature.")]
        ValreVo.IADParameter MinorDiameter { get; }

        [Description("Returns the IADParameter which defines the thread length of this external thread feature."), DispId(3)]
        ValreVo.IADParameter ThreadLength { get; }

        [Description("Returns true if the external thread feature is creating a chamfer on the circular edge."), DispId(4)]
        bool HasEdgeChamfer { get; }

        /// <summary>
        /// Special symbols are replaced by regular characters here, so text compared or parsed from
        /// Callout may differ from what CalloutRTF renders.
        /// </summary>
        [Description("Returns a plain text string containing the callout for the external thread feature.  If the callout contained one of the special Symbols it will be changed to a regular character.  Use the CalloutRTF property to get the rich text string if needed."), DispId(5)]
        string Callout { get; }

        [DispId(6), Description("Returns a rich text format string containing the callout for the external thread feature.")]
        string CalloutRTF { get; }
    }

}
