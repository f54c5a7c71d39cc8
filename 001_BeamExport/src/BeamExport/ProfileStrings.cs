/*
 * Bundles per-profile-family string lists and a list of split characters into one object;
 * DataRegistry.profileStrings holds such an instance and starts as null. The constructor gives
 * every property a fresh empty list, so a new instance has no null members, and Count or iteration
 * can be used at once. Each family list is named after a PROFILETYPE member, but only some members
 * have one. There is no list for Channel_SRC, the SRC variants, Brace_H, Brace_Box, Brace_Pipe,
 * Brace_T, Brace_C, Brace_2C, Brace_FB or the Omote braces. No ordering or content is imposed on
 * the lists here.
 */
using System.Collections.Generic;
using FarPoint.Win.Spread;
using FarPoint.Win.Spread.CellType;
using DiffCommon;
using GarroLor;
using DiffTool;
using BeamExport;

namespace BeamExport
{
	internal class ProfileStrings
	{
		/// <summary>
		/// This is a list of char rather than a string, so entries can be added or removed one at a
		/// time; it is empty after construction.
		/// </summary>
		internal System.Collections.Generic.List<char> SplitChar
		{
			get;
			set;
		}
		/// <summary>
		/// Every property has an internal setter, so a caller can replace a list, including with
		/// null, which the constructor's non-null guarantee does not cover.
		/// </summary>
		internal System.Collections.Generic.List<string> ProfileStringH
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringRollH
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringBox
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringRollBox
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringBox_CFT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringRollBox_CFT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringPipe
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringPipe_CFT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringChannel
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringLipC
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringBrace_R
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringBrace_M
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringBrace_2M
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringBrace_L
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringBrace_2L
		{
			get;
			set;
		}
		/// <summary>
		/// The cross and X/Y composite families each have a plain list and a Roll list, mirroring
		/// the paired PROFILETYPE members.
		/// </summary>
		internal System.Collections.Generic.List<string> ProfileStringCross
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringCrossRoll
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringXHUT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringXRollHURollT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringXHDT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringXRollHDRollT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringYHRT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringYRollHRRollT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringYHLT
		{
			get;
			set;
		}
		internal System.Collections.Generic.List<string> ProfileStringYRollHLRollT
		{
			get;
			set;
		}
		/// <summary>
		/// RC is the PROFILETYPE that ProfileInfo(int) and the first two DataColumn constructors
		/// assign.
		/// </summary>
		internal System.Collections.Generic.List<string> ProfileStringRC
		{
			get;
			set;
		}
		/// <summary>
		/// Each instance allocates its own lists, so two ProfileStrings objects share no list after
		/// construction unless a setter makes them share one.
		/// </summary>
		internal ProfileStrings()
		{
			this.SplitChar = new System.Collections.Generic.List<char>();
			this.ProfileStringH = new System.Collections.Generic.List<string>();
			this.ProfileStringRollH = new System.Collections.Generic.List<string>();
			this.ProfileStringBox = new System.Collections.Generic.List<string>();
			this.ProfileStringRollBox = new System.Collections.Generic.List<string>();
			this.ProfileStringBox_CFT = new System.Collections.Generic.List<string>();
			this.ProfileStringRollBox_CFT = new System.Collections.Generic.List<string>();
			this.ProfileStringPipe = new System.Collections.Generic.List<string>();
			this.ProfileStringPipe_CFT = new System.Collections.Generic.List<string>();
			this.ProfileStringChannel = new System.Collections.Generic.List<string>();
			this.ProfileStringLipC = new System.Collections.Generic.List<string>();
			this.ProfileStringBrace_R = new System.Collections.Generic.List<string>();
			this.ProfileStringBrace_M = new System.Collections.Generic.List<string>();
			this.ProfileStringBrace_2M = new System.Collections.Generic.List<string>();
			this.ProfileStringBrace_L = new System.Collections.Generic.List<string>();
			this.ProfileStringBrace_2L = new System.Collections.Generic.List<string>();
			this.ProfileStringCross = new System.Collections.Generic.List<string>();
			this.ProfileStringCrossRoll = new System.Collections.Generic.List<string>();
			this.ProfileStringXHUT = new System.Collections.Generic.List<string>();
			this.ProfileStringXRollHURollT = new System.Collections.Generic.List<string>();
			this.ProfileStringXHDT = new System.Collections.Generic.List<string>();
			this.ProfileStringXRollHDRollT = new System.Collections.Generic.List<string>();
			this.ProfileStringYHRT = new System.Collections.Generic.List<string>();
			this.ProfileStringYRollHRRollT = new System.Collections.Generic.List<string>();
			this.ProfileStringYHLT = new System.Collections.Generic.List<string>();
			this.ProfileStringYRollHLRollT = new System.Collections.Generic.List<string>();
			this.ProfileStringRC = new System.Collections.Generic.List<string>();
		}
	}
}
