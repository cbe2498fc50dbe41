/*
 * Exposes one exploded view of an assembly session: its type, name, unique identifier, owning
 * session and root, whether it is current, its ordered steps, and the exploded-state world
 * transform of any occurrence. Name and Identifier are separate properties, and
 * IADExplodedViews.Item accepts the identifier, so the identifier is the value to keep when a view
 * must be found again.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [ComVisible(true), Guid("9485DE5F-6F27-4db0-BCAC-22CE8B9F70C7"), InterfaceType(ComInterfaceType.InterfaceIsDual), Description("IADExplodedView interface")]
    public interface IADExplodedView
    {
        [DispId(1), Description("Gets the type of this object")]
        ValreVo.ADObjectType Type { get; }

        [DispId(2), Description("Gets the name of this exploded view")]
        string Name { get; }

        [Description("Returns the assembly session for this set of exploded views"), DispId(3)]
        ValreVo.IADAssemblySession Session { get; }

        [DispId(4), Description("Returns the automation root")]
        ValreVo.IADRoot Root { get; }

        [Description("Return whether the view is a current view"), DispId(5)]
        bool IsCurrent { get; }

        [DispId(6), Description("Gets the steps created in the exploded view")]
        ValreVo.IADExplodedViewSteps ExplodedViewSteps { get; }

        [DispId(7), Description("Gets the unique identifier for this exploded view")]
        string Identifier { get; }

        /// <summary>
        /// The result is a world transform in the exploded state for the given occurrence, not a
        /// per-step transformation.
        /// </summary>
        [DispId(8), Description("Gets the world transform for the occurrence in exploded state")]
        ValreVo.IADTransformation GetTransformForOccurrence([In] ValreVo.IADOccurrence pOccurrence);
    }

}
