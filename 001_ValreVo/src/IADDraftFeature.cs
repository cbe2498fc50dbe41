/*
 * Exposes a read-only COM view of a draft feature as an extension of IADPartFeature: the draft
 * angle parameter, the draft direction flag, the neutral plane reference and the collection of
 * drafted faces. The interface is dual, so clients can bind through the vtable or late-bind by
 * DispId.
 */
namespace ValreVo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.ComponentModel;

    [ComVisible(true), Guid("E1032973-2D79-4ff9-8865-802671F47FB8"), InterfaceType(ComInterfaceType.InterfaceIsDual), Description("IADDraftFeature interface")]
    public interface IADDraftFeature : IADPartFeature
    {
        [DispId(1), Description("Returns the angle parameter of how much a given face or faces must be drafted")]
        ValreVo.IADParameter DraftAngleParameter { get; }

        [DispId(2), Description("Returns True if the draft is to be outward")]
        bool IsOutwardDraft { get; }

        [Description("Returns the draft neutral plane"), DispId(3)]
        ValreVo.IADTargetProxy DraftNeutralPlane { get; }

        [Description("Returns the faces used for drafting"), DispId(4)]
        ValreVo.IObjectCollector DraftFaces { get; }
    }
}
