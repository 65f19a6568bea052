/*
 * Finds and reads game description XML files, the shared hi2txt.dtd and the hiscore.dat entry
 * list. getRepositories builds and caches one ordered list of existing directories and zip
 * archives around the description folder, the program root and the working directory.
 * getFileContent reads a named file from one repository, either as a plain file or as a zip entry.
 * getGameDescription searches the repositories in order, follows a sameas redirect and then tries
 * clones listed in hiscore.dat, keeping a tried list so that cycles end. The repository list, the
 * DTD text and the hiscore entries, keyed by game restriction, are cached in fields across calls.
 */
using System.Collections.Generic;
using System.IO.Compression;
using System.Text;
using System.Text.RegularExpressions;
using ExtensionFilter = hi2txt.wellano.common.io.ExtensionFilter;
using FileFactory = hi2txt.wellano.common.io.FileFactory;
using XMLFactory = hi2txt.wellano.common.xml.XMLFactory;
using FileUtil = hi2txt.java.io.FileUtil;
using StringUtil = hi2txt.java.lang.StringUtil;
using Matcher = hi2txt.java.util.regex.Matcher;
using ZipUtil = hi2txt.java.util.zip.ZipUtil;
using FileX = hi2txt.langx.io.FileX;
using ListX = hi2txt.langx.util.ListX;
using Document = hi2txt.org.w3c.dom.Document;

namespace hi2txt.wellano.hi2txt.model
{
	public class FileStructure {

		/// <summary>
		/// In each searched location the three archive names are tried in this order.
		/// </summary>
		private const string REPOSITORY_ZIP = "hi2txt.zip";
		private const string REPOSITORY_ZIP2 = "hiscore.zip";
		private const string REPOSITORY_ZIP3 = "HiToText.zip";
		private const string REPOSITORY_ONGOING = "ongoing";
		/// <summary>
		/// Captures the quoted .dtd file name on a doctype line, e.g. &lt;!DOCTYPE hi2txt SYSTEM
		/// "hi2txt.dtd"&gt; yields hi2txt.dtd.
		/// </summary>
		private const string PATTERN_DTD = ".*\"(.*\\.dtd)\".*";

		/// <summary>
		/// Cached entries together with the restriction they were read with.
		/// </summary>
		private IList<HiscoredatEntry> hiscoredat;
		private string hiscoredat_gameRestriction;
		private string dtd;
		private string descriptionDB;
		private IList<string> mRepositories;
		/// <summary>
		/// A null or empty path turns hiscore.dat reading off, and readHiscoredat then returns an
		/// empty list.
		/// </summary>
		private string hiscoredatPath = "";

		public FileStructure() {
		}

		public FileStructure setHiscoredat(string hiscoredat) {
			hiscoredatPath = hiscoredat;
			return this;
		}

		public FileStructure setDescriptionDB(string description) {
			descriptionDB = description;
			return this;
		}

		public IList<HiscoredatEntry> readHiscoredat(string gameRestriction) {
			IList<HiscoredatEntry> entries = new List<HiscoredatEntry>();
			if (hiscoredatPath != null && StringUtil.length(hiscoredatPath) > 0) {
				// The file is re-read when nothing is cached, or when a non-null restriction
				// differs from the cached one. A null restriction reuses whatever is cached.
				if (hiscoredat == null || gameRestriction != null && !StringUtil.equals(gameRestriction, hiscoredat_gameRestriction)) {
					System.IO.FileInfo file = new System.IO.FileInfo(hiscoredatPath);
					try {
						hiscoredat = Hiscoredat.read(file, gameRestriction);
						entries = hiscoredat;
						hiscoredat_gameRestriction = gameRestriction;
					} catch (System.IO.IOException e) {
						// On failure the cache is left untouched and the empty list is returned.
						Log.err("Unable to read hiscore.dat file: " + e.Message);
					}
				} else {
					return hiscoredat;
				}
			}
			return entries;
		}

		private string getDTD() {
			// The DTD is cached only once found; while none is found, null is returned and every
			// call searches again.
			if (dtd != null && StringUtil.length(dtd) > 0) {
				return dtd;
			}
			IList<string> repositories = getRepositories();
			// The first repository, in getRepositories order, that has a non-empty hi2txt.dtd
			// wins.
			foreach (string repository in repositories) {
				string content = getFileContent(repository, "hi2txt.dtd");
				if (content != null && StringUtil.length(content) > 0) {
					dtd = content;
					return dtd;
				}
			}
			return null;
		}

		public string getGameDescription(string game) {
			IList<string> tried = new global::hi2txt.java.util.ArrayList<string>();
			return _getGameDescription(game, tried);
		}

		private string _getGameDescription(string game, IList<string> tried) {
			// The game is recorded before searching, so chains such as a → b → a stop instead of
			// recursing forever.
			tried.Add(game);
			string description = null;
			IList<string> repositories = getRepositories();
			foreach (string repository in repositories) {
				description = getFileContent(repository, game + ".xml");
				if (description != null && StringUtil.length(description) > 0) {
					break;
				}
			}
			if (description != null && StringUtil.length(description) > 0) {
				string sameas = getSameasFromGameDescription(description);
				// The sameas result replaces this game's own text. If the target yields nothing,
				// description becomes null and the method falls through to the clone search. If
				// the target was already tried, the game's own text is returned.
				if (sameas != null && StringUtil.length(sameas) > 0 && !tried.Contains(sameas)) {
					description = _getGameDescription(sameas, tried);
					if (description != null && StringUtil.length(description) > 0) {
						return description;
					}
				}
			}
			if (description != null && StringUtil.length(description) > 0) {
				return description;
			}
			// This is reached only without a usable description. hiscore.dat is read with this
			// game as the restriction, and each untried clone is searched in turn; the first
			// non-empty result wins.
			IList<HiscoredatEntry> entries = readHiscoredat(game);
			if (entries != null) {
				IList<string> clones = Hiscoredat.getClones(entries, game);
				foreach (string clone in clones) {
					if (!tried.Contains(clone)) {
						description = _getGameDescription(clone, tried);
						if (description != null && StringUtil.length(description) > 0) {
							return description;
						}
					}
				}
			}
			return null;
		}

		private static void addDirectory(IList<string> repositories, string path) {
			// Canonical paths make one folder written two ways appear once; only existing
			// directories are added.
			string canonical = FileUtil.getCanonicalPath(new System.IO.FileInfo(path));
			if (System.IO.Directory.Exists(canonical) && !ListX.contains<string>(repositories, canonical)) {
				ListX.add<string>(repositories, canonical);
			}
		}

		private static void addFile(IList<string> repositories, string path) {
			string canonical = FileUtil.getCanonicalPath(new System.IO.FileInfo(path));
			if (FileUtil.exists(new System.IO.FileInfo(canonical)) && !ListX.contains<string>(repositories, canonical)) {
				ListX.add<string>(repositories, canonical);
			}
		}

		/// <summary>
		/// The list is built on the first call and cached, so setDescriptionDB calls made
		/// afterwards have no effect on it. Order matters because every search takes the first hit:
		/// the description folder and its archives, then its ongoing subfolder, then the parent
		/// folder's archives, then the program root and the working directory.
		/// </summary>
		public IList<string> getRepositories() {
			if (mRepositories != null) {
				return mRepositories;
			}
			IList<string> repositories = new global::hi2txt.java.util.ArrayList<string>();
			if (descriptionDB != null && StringUtil.length(descriptionDB) > 0) {
				addDirectory(repositories, descriptionDB);
				addFile(repositories, System.IO.Path.Combine(descriptionDB, REPOSITORY_ZIP));
				addFile(repositories, System.IO.Path.Combine(descriptionDB, REPOSITORY_ZIP2));
				addFile(repositories, System.IO.Path.Combine(descriptionDB, REPOSITORY_ZIP3));
				addDirectory(repositories, System.IO.Path.Combine(descriptionDB, REPOSITORY_ONGOING));
				addFile(repositories, System.IO.Path.Combine(descriptionDB, REPOSITORY_ONGOING, REPOSITORY_ZIP));
				addFile(repositories, System.IO.Path.Combine(descriptionDB, REPOSITORY_ONGOING, REPOSITORY_ZIP2));
				addFile(repositories, System.IO.Path.Combine(descriptionDB, REPOSITORY_ONGOING, REPOSITORY_ZIP3));
				addFile(repositories, System.IO.Path.Combine(System.IO.Path.Combine(descriptionDB, ".."), REPOSITORY_ZIP));
				addFile(repositories, System.IO.Path.Combine(System.IO.Path.Combine(descriptionDB, ".."), REPOSITORY_ZIP2));
				addFile(repositories, System.IO.Path.Combine(System.IO.Path.Combine(descriptionDB, ".."), REPOSITORY_ZIP3));
			}
			addFile(repositories, System.IO.Path.Combine(CmdManager.getAbsoluteRootPath(), REPOSITORY_ZIP));
			addFile(repositories, System.IO.Path.Combine(CmdManager.getAbsoluteRootPath(), REPOSITORY_ZIP2));
			addFile(repositories, System.IO.Path.Combine(CmdManager.getAbsoluteRootPath(), REPOSITORY_ZIP3));
			addFile(repositories, System.IO.Path.Combine(CmdManager.getWorkingDirPath(), REPOSITORY_ZIP));
			addFile(repositories, System.IO.Path.Combine(CmdManager.getWorkingDirPath(), REPOSITORY_ZIP2));
			addFile(repositories, System.IO.Path.Combine(CmdManager.getWorkingDirPath(), REPOSITORY_ZIP3));
			mRepositories = repositories;
			return repositories;
		}

		private string getSameasFromGameDescription(string gameDescription) {
			string sameas = null;
			Document document = getDocumentFromGameDescription(gameDescription);
			if (document != null) {
				System.Xml.XmlNode root = XMLFactory.getChildByTagName(document, "hi2txt");
				System.Xml.XmlNode sameasNode = XMLFactory.getChildByTagName(root, "sameas");
				if (sameasNode != null) {
					string id = XMLFactory.getAttributeN(sameasNode, "id");
					if (id != null) {
						sameas = id;
						Log.trace("description is using clone: " + sameas);
					}
				}
			}
			return sameas;
		}

		private static string stream2String(System.IO.Stream stream) {
			StringBuilder builder = new StringBuilder(2048);
			// Lines are re-joined with '\n', so CRLF input becomes LF and a trailing newline is
			// always added; an empty stream gives "".
			System.IO.StreamReader reader = new System.IO.StreamReader(stream, Encoding.UTF8);
			string line = reader.ReadLine();
			while (line != null) {
				builder.Append(line);
				builder.Append('\n');
				line = reader.ReadLine();
			}
			return builder.ToString();
		}

		public Document getDocumentFromGameDescription(string gameDescription) {
			if (gameDescription != null && !StringUtil.isEmpty(gameDescription)) {
				bool hasDoctype = false;
				string dtdName = null;
				try {
					System.IO.StringReader reader = new System.IO.StringReader(gameDescription);
					string line = null;
					while ((line = reader.ReadLine()) != null) {
						// Only the first doctype line is examined, and the DTD name must be on
						// that same line.
						if (StringUtil.startsWith(StringUtil.trim(line), "<!DOCTYPE ")) {
							hasDoctype = true;
							MatchCollection matches = Regex.Matches(line, PATTERN_DTD);
							// A doctype without a quoted .dtd name still sets hasDoctype, but
							// leaves dtdName null.
							if (!Matcher.matches(matches)) {
								break;
							}
							dtdName = matches[0].Groups[1].Value;
							break;
						}
					}
					reader.Close();
				} catch (System.IO.FileNotFoundException e) {
					Log.err("unable to read xml file: " + e.Message);
					return null;
				} catch (System.IO.IOException e) {
					Log.err("unable to read xml file: " + e.Message);
					return null;
				}
				Document document = null;
				try {
					// The DTD is fetched only when the doctype named one, and whatever name it
					// gave, hi2txt.dtd is what getDTD loads.
					string dtdContent = dtdName != null && StringUtil.length(dtdName) > 0 ? getDTD() : null;
					document = XMLFactory.getDocument(gameDescription, hasDoctype, dtdContent);
				} catch (System.Exception e) {
					Log.err("unable to read xml file: " + e.Message);
					return null;
				}
				return document;
			}
			return null;
		}

		public static string getGameName(string pPath) {
			System.IO.FileInfo file = new System.IO.FileInfo(pPath);
			if (StringUtil.equals(FileUtil.getName(FileUtil.getParentFile(FileUtil.getParentFile(file))), "nvram")) {
				return FileFactory.getBasename(FileUtil.getName(FileUtil.getParentFile(file)));
			}
			return FileFactory.getBasename(FileUtil.getName(file));
		}

		private string getFileContent(string repository, string filename) {
			string content = null;
			// A directory repository is looked up by joining the file name to the folder path; a
			// file with any other ending than .zip gives null.
			if (FileX.isDirectory(repository)) {
				System.IO.FileInfo file = new System.IO.FileInfo(System.IO.Path.Combine(repository, filename));
				if (FileUtil.exists(file)) {
					if (StringUtil.endsWith(FileUtil.getAbsolutePath(file), ".dtd")) {
						Log.trace("reading dtd from file: " + FileUtil.getAbsolutePath(file));
					} else {
						Log.trace("reading a description from file: " + FileUtil.getAbsolutePath(file));
					}
					System.IO.FileStream stream = System.IO.File.OpenRead(FileUtil.getAbsolutePath(file));
					content = stream2String(stream);
					stream.Close();
				}
			} else if (FileX.isFile(repository) && StringUtil.endsWith(repository, ".zip")) {
				string zipPath = FileUtil.getAbsolutePath(new System.IO.FileInfo(repository));
				using (ZipArchive zip = System.IO.Compression.ZipFile.OpenRead(repository))
				foreach (ZipArchiveEntry entry in zip.Entries) {
					// entry.Name is only the last path segment, so a matching entry in any folder
					// of the archive counts, and the first in entry order is read.
					if (StringUtil.equals(entry.Name, filename)) {
						if (StringUtil.endsWith(filename, ".dtd")) {
							Log.trace("reading dtd from file: " + zipPath + ", entry " + ZipUtil.getName(entry));
						} else {
							Log.trace("reading a description from file: " + zipPath + ", entry " + ZipUtil.getName(entry));
						}
						System.IO.Stream stream = entry.Open();
						content = stream2String(stream);
						stream.Close();
						break;
					}
				}
			}
			return content;
		}

		public IList<string> getGamesList(string repository) {
			IList<string> games = new global::hi2txt.java.util.ArrayList<string>();
			if (FileX.isDirectory(repository)) {
				// Only the top folder's .xml files are listed, and the returned names keep their
				// extension.
				System.IO.FileInfo[] files = FileUtil.listFiles(new System.IO.FileInfo(repository), new ExtensionFilter("xml"));
				for (int i = 0; i < files.Length; i++) {
					ListX.add<string>(games, FileUtil.getName(files[i]));
				}
			} else if (FileX.isFile(repository) && StringUtil.endsWith(repository, ".zip")) {
				using (ZipArchive zip = System.IO.Compression.ZipFile.OpenRead(repository))
				foreach (ZipArchiveEntry entry in zip.Entries) {
					// Entries are matched by name alone at any depth, so same-named files in
					// different archive folders are listed more than once.
					if (StringUtil.endsWith(entry.Name, ".xml")) {
						ListX.add<string>(games, entry.Name);
					}
				}
			}
			return games;
		}
	}
}
