/*
 * Declares the catalogue contract. An ICatalogue takes packages as streams or strings, removes
 * entries by serial, and exposes categories, skins and a selected protocol. It raises
 * CatalogueUpdated through the parameterless Updated delegate. Data is reached through read-only
 * collections that each offer Count, an int indexer and IEnumerable. Categories lead to
 * subcategories and applications, applications lead to skins, and skins lead to devices, profiles
 * and media, which can be filtered by EMediaSubType and opened as a Stream.
 */
using System;
using System.Drawing;
using System.Collections;
using System.IO;

namespace JALBERIO.Catalogue
{
	public enum EUsage
	{
		BACKGROUND,
		FOREGROUND
	}

	/// <summary>
	/// Stored as a byte, so LON is 0 and Unknown is 3. Adding new members after Unknown keeps the
	/// earlier values unchanged.
	/// </summary>
	public enum EProtocol : byte
	{
		LON, N2, BACNET,
		Unknown,
	}

	public delegate void Updated();
	public interface ICatalogue
	{
		void Add(Stream package);
		void Add(string package);
		void Remove(string serial);
		void Update(string package);
		void Update(Stream package);
		ICategories Categories {get;}
		EProtocol SelectedProtocol {get; set;}
		ISkins Skins {get;}
		string Version {get; }
		event Updated CatalogueUpdated;
		/// <summary>
		/// Looks up skins by a pair of keys, a program ID and an application ID, rather than by
		/// position.
		/// </summary>
		ISkins this[string programID, string applicationID]{get;}

	}
	public interface ICategories : IEnumerable
	{
		ICategory this[int index] {get;}
		int Count {get;}
	}
	public interface ICategory
	{
		string Name{get;}
		IColor GetColor(EUsage usage);
		ICategories SubCategories {get;}
		IApplicationIDs Applications {get;}
	}
	public interface IColor
	{
		EUsage Usage {get;}
		Color Col {get;}
	}
	public interface IDevices : IEnumerable
	{
		IDevice this[int index] {get;}
		int Count {get;}
	}

	public interface IDevice
	{
		/// <summary>
		/// The name of the device
		/// </summary>
		string Name {get;}
		/// <summary>
		/// the family of the device
		/// </summary>
		string Family {get;}
	}
	public interface IMedias : IEnumerable
	{
		/// <summary>
		/// Returns a narrowed IMedias rather than a single IMedia, so a subtype filter can be
		/// counted, indexed or enumerated like the full set.
		/// </summary>
		IMedias this[EMediaSubType subType]{get;}
		IMedia this[int index]{get;}
		int  Count{get;}
	}
	public enum EMediaSubType : byte
	{
		GENERIC,
		/// <summary>
		/// Each member is chained from the previous one, giving GENERIC 0 through IMAGE 6 within a
		/// byte.
		/// </summary>
		SKIN_COMPILED = GENERIC + 1,
		DEV_DEP_UOM = SKIN_COMPILED + 1,
		DEV_IND_UOM = DEV_DEP_UOM + 1, 
		WORD_DOCUMENTATION = DEV_IND_UOM + 1,
		PDF_DOCUMENTATION = WORD_DOCUMENTATION + 1,
		IMAGE = PDF_DOCUMENTATION + 1
		,
	}
	public interface IMedia
	{
		EMediaSubType SubType{get;}
		string FullPath{get;}
		string FileExtension{get;}
		Stream GetMedia();
	}


	public interface ISkins : IEnumerable
	{
		ISkin this[string serial] {get;}
		ISkin this[int index] {get;}
		int Count{get;}
	}
	public interface IProfiles : IEnumerable
	{
		IProfile this[int index] {get;}
		int Count{get;}
	}
	public interface IProfile
	{
		string ProgramID {get;}
	}

	public interface IApplicationIDs : IEnumerable
	{
		IApplication this[int index] {get;}
		int Count {get;}
	}

	public interface IApplication
	{
		string ApplicationID{get;}
		ISkins Skins{get;}
		Image Image{get;}
		Image Icon{get;}
	}		
	public interface ISkin
	{
		string Serial { get;}
		string Name { get;}
		string Description {get;}
		string Revision {get;}
		ICategory Category {get;}
		string Model{get;}
		string Author {get;}
		string Culture {get;}
		Image Icon {get;}
		Image Image {get;}
		EProtocol Protocol{get;}
		IDevices Devices{get;}
		IApplicationIDs AppIDs {get;}
		IProfiles Profiles {get;}
		IMedias Medias {get;}
		string DocumentationFile{get;}
	}
}
