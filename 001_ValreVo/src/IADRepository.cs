/*
 * Declares a COM dual interface for a repository. It exposes the repository's name, type, root
 * folder and automation root, and controls who can access it. Publish and UnPublish grant or
 * withdraw access for the users, teams and roles gathered in three IObjectCollector arguments.
 * UnPublishToAll withdraws access from everyone except the owner. The IsPublished methods query
 * access in general or for one team, user or role.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace ValreVo
{
	[Guid("4390925E-605C-4ec3-87C1-1E771A7D1C5E")]
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Description("IADRepository interface")]
	public interface IADRepository
	{
		[DispId(1)]
		ADObjectType Type{[Description("Returns a pre-defined constant that identifies the type of this object")]get;}

		[DispId(2)]
		string Name{[Description("Returns the repository's name")]get;}

		[DispId(3)]
		IADFolder RootFolder{[Description("Returns interface to the repository's top most folder")]get;}

		[DispId(4)]
		IADRoot Root{[Description("Returns the automation root")]get;}

		/// <summary>
		/// Publish and UnPublish take all three collectors in the same order (users, teams, roles),
		/// so callers pass each group in its matching position.
		/// </summary>
		[DispId(5)]
		[Description("Makes the entire repository accessible to specified users, teams and roles")]
		void		Publish([In]IObjectCollector pUsers, [In]IObjectCollector pTeams, [In] IObjectCollector pRoles);

		[DispId(6)]
		[Description("Makes the entire repository inaccessible to specified users, teams and roles")]
		void		UnPublish([In]IObjectCollector pUsers, [In]IObjectCollector pTeams, [In] IObjectCollector pRoles);

		[DispId(7)]
		[Description("Makes the entire repository inaccessible to All, other than the owner")]
		void		UnPublishToAll();

		/// <summary>
		/// IsPublished asks whether anyone other than the owner has access; the three overloads
		/// after it narrow the question to one team, user or role.
		/// </summary>
		[DispId(8)]
		[Description("Determines if the repository is accessible to anyone other than the owner")]
		bool		IsPublished();

		[DispId(9)]
		[Description("Determines if the repository is accessible to the specified Team")]
		bool		IsPublishedToTeam([In]IADTeam	pTeam);

		[DispId(10)]
		[Description("Determines if the repository is accessible to the specified User")]
		bool		IsPublishedToUser([In] IADUser	pUser);

		[DispId(11)]
		[Description("Determines if the repository is accessible to the specified Role")]
		bool		IsPublishedToRole([In]IADTeamRole	pRole);
	}
}
