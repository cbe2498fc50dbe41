/*
 * Declares COM interop contracts for teams: a team with a name, members and roles, a single role,
 * and a collection of roles. A role is created on the team with AddRole and then given to a member
 * through AssigneRoleToMember. These two calls are linked only by the role name string. Membership
 * is changed with AddMember and checked with IsMember.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace ValreVo
{
	//------------------------------------------------------------
	// Interface IADTeam

	[ComVisible(true), ComImport,
	Guid("18B9AD52-1EDA-4317-A1DA-F48057E672D6"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADTeam interface")
	]
	public interface IADTeam
	{
		
		#region Properties

		[DispId(1)]
		[Description("Returns a pre-defined constant that identifies the type of this object")]
		ADObjectType Type { get; }

		[DispId(2)]
		[Description("Returns this team's name")]
		string Name { get; }

		[DispId(3)]
		[Description("Returns a collection of members in this team")]
		IADUsers TeamMembers { get; }

		[DispId(4)]
		[Description("Returns the automation root")]
		IADRoot Root { get; }

		#endregion
		
		#region Methods

		/// <summary>
		/// The call is void; the added user is seen afterwards through TeamMembers or IsMember.
		/// </summary>
		[DispId(5)]
		[Description("Adds speicified user as a new member of this team and returns the member's interface")]
		void AddMember([In]IADUser pUser);
		
		/// <summary>
		/// Returns only a bool, which can be checked before AddMember; the implementing object
		/// decides how adding the same user twice is handled.
		/// </summary>
		[DispId(6)]
		[Description("Checks if specified user is a member of this team and if so returns the member's interface")]
		bool IsMember([In]IADUser pUser);
		
		/// <summary>
		/// Removes the team itself, so later calls on this interface refer to a team that no longer
		/// exists.
		/// </summary>
		[DispId(7)]
		[Description("Removes this team")]
		void Remove();
		
		/// <summary>
		/// Returns the new role. Its name is what AssigneRoleToMember and IADTeamRoles.Item use to
		/// find it.
		/// </summary>
		[DispId(8)]
		[Description("Add a role to this team")]
		IADTeamRole AddRole([In]String roleName);
		
		/// <summary>
		/// The role is matched by its roleName string rather than by an IADTeamRole object, so the
		/// name must match the one given to AddRole.
		/// </summary>
		[DispId(9)]
		[Description("Assign a role to a team member")]
		void AssigneRoleToMember([In]IADUser pUser, [In]String roleName);

		/// <summary>
		/// This is a read-only property even though it sits in the Methods region; its place after
		/// DispId 9 also fixes its vtable slot.
		/// </summary>
		[DispId(10)]
		[Description("Returns a collection of roles in this team")]
		IADTeamRoles Roles{ get; }

		#endregion

	}

	//------------------------------------------------------------
	// Interface IADTeamRole

	[ComVisible(true), ComImport,
	Guid("0424BB75-6AA9-4249-9EA7-E25CF0FDBD5A"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADTeamRole interface")
	]
	public interface IADTeamRole
	{
		
		#region Properties

		[DispId(1)]
		[Description("Returns a pre-defined constant that identifies the type of this object")]
		ADObjectType Type { get; }

		[DispId(2)]
		[Description("Returns this Role's name")]
		string RoleName { get; }

		[DispId(3)]
		[Description("Returns this Role's team name")]
		string TeamName { get; }

		[DispId(4)]
		[Description("Returns the automation root")]
		IADRoot Root { get; }

		#endregion

	}

	//------------------------------------------------------------
	// Interface IADTeamRoles

	[ComVisible(true), ComImport,
	Guid("98872FB4-A7CB-436d-91C6-6696699E1955"),
	InterfaceType(ComInterfaceType.InterfaceIsDual),
	Description("IADTeamRoles interface")
	]
	public interface IADTeamRoles
	{
		
		#region Properties

		[DispId(-4)]
		[Description("Returns an enumerator for the collection")]
		IEnumerator GetEnumerator();
		
		/// <summary>
		/// The index is a VARIANT, so either a role name string or a number can be passed.
		/// </summary>
		[DispId(0)]
		[Description("Given role's name or an index into the collection, returns IADTeamRole interface")]
		IADTeamRole Item(object index);
		
		[DispId(1)]
		[Description("Returns the number of IADTeamRole in this collection")]
		int Count { get; }
		
		[DispId(2)]
		[Description("Returns an enumerator for the collection")]
		DIEnum Enum { get; }

		#endregion
	}

}
