/*
 * Declares the COM dual interface for a design's descriptive and physical properties. Unit values
 * are read-only, while density, number, description, material and the BOM flag can be read and
 * written. Extended and custom properties are reached through get and set method pairs that share
 * a name.
 */
namespace ValreVo
{
	using ValreVo;
	using System;
	using System.ComponentModel;
	using System.Runtime.InteropServices;

	/// <summary>
	///    The IADDesignProperties interface
	/// </summary>
	[Guid("0098B123-ABE9-45b3-B9A7-A94838579F9D"),
	ComVisible(true),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADDesignProperties interface")]
	public interface IADDesignProperties
	{

		[DispId(1)]
		[Description("Returns the model units of design")]
		ADUnits ModelUnits { get; }

		[DispId(2)]
		[Description("Returns the mass units of the design")]
		ADUnits MassUnits { get; }

		/// <summary>
		/// Density is exposed as a plain double. The interface does not say which units it uses.
		/// </summary>
		[DispId(3)]
		[Description("Sets/Returns the Density of the design")]
		double Density { get; set; }

		[DispId(4)]
		[Description("Sets/Returns Part/Assembly Number")]
		string Number { get; set; }

		[DispId(5)]
		[Description("Sets/Returns Part/Assembly Description")]
		string Description { get; set; }

		[DispId(6)]
		[Description("Returns the Length units of design")]
		ADUnits LengthDisplayUnits { get; }

		[DispId(7)]
		[Description("Returns the Angle units of design")]
		ADUnits AngleDisplayUnits { get; }

		/// <summary>
		/// Reads a property chosen by an enum identifier and returns it as a variant, so the caller
		/// must know the type to expect.
		/// </summary>
		[DispId(8)]
		[Description("Returns the design property for the input property identifier")]
		object ExtendedDesignProperty([In] ADExtendedDesignProperty propertyID);

		/// <summary>
		/// Setter counterpart of the getter above. It has no explicit DispId, so COM interop
		/// assigns its dispatch identifier rather than this declaration fixing one.
		/// </summary>
		[Description("Sets the design property for the input property identifier")]
		void ExtendedDesignProperty([In] ADExtendedDesignProperty propertyID, [In] object propertyValue);

		[DispId(10)]
		[Description("Gets/sets the name of the material of the design.")]
		string Material { get; set; }

		/// <summary>
		/// Looks up a custom property by name and returns it as a variant.
		/// </summary>
		[DispId(11)]
		[Description("Returns the custom property for the input property name")]
		object CustomProperty([In] string propertyName);

		/// <summary>
		/// Writes a custom property by name. Per the description, the name must already exist on
		/// the design or be defined on the local machine.
		/// </summary>
		[Description("Sets the custom property for the input property name. Input name should correspond to an existing property of this design or an existing definition on the local machine")]
		void CustomProperty([In] string propertyName, [In] object propertyValue);

		[DispId(13)]
		[Description("Gets/Sets the Treat as part in BOM property.")]
		bool TreatAsPartInBOM { get; set; }
	}
}
