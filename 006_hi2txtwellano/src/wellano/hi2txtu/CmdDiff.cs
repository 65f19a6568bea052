/*
 * Compares two hiscore.dat files and prints which game names were removed, cloned, added or
 * modified. Both files are read into entry lists. A game found only in the first file is removed,
 * one found only in the second is added, and one found in both is modified when its location
 * differs. Added games that share a location with another game in the second file are printed as
 * cloned instead of added. The optional -descr directory is checked for <game>.xml files to note
 * support, and each category prints sorted and numbered.
 */
using System;
using System.Collections.Generic;
using System.IO;
using hi2txt.wellano.hi2txt;
using hi2txt.wellano.hi2txt.model;
using hi2txt.wellano.hi2txtu;
using hi2txt.java.io;
using hi2txt.java.lang;
using hi2txt.java.util;
using hi2txt.langx.io;
using hi2txt.langx.util;

namespace hi2txt.wellano.hi2txtu {
    public class CmdDiff {
        public static void main(String[] args) {
            String lHiscoredat = null;
            String lHiscoredat2 = null;
            String lDescriptor = null;

            // Options are read from index 1. -hiscoredat is the baseline and -hiscoredat2 the file
            // compared against it; both are required, while -descr is optional.
            for (int i = 1; i < args.Length; i++) {
                switch(args[i]) {
                case "-hs":
                case "-hiscoredat":
                    i++;
                    lHiscoredat = args[i];
                    break;
                case "-hiscoredat2":
                    i++;
                    lHiscoredat2 = args[i];
                    break;
                case "-ds":
                case "-descr":
                    i++;
                    lDescriptor = args[i];
                    break;
                default:
                    Log.err("unknown '" + args[i] + "' parameter.");
                    break;
                }
            }

            if (lHiscoredat == null) {
                Log.err("-hiscoredat not specified!");
                SystemX.exit(1);
            }
            if (lHiscoredat2 == null) {
                Log.err("-hiscoredat2 not specified!");
                SystemX.exit(1);
            }
            // A given -descr must name an existing directory; leaving it out only suppresses the
            // support notes.
            if (lDescriptor != null && !Directory.Exists(lDescriptor)) {
                Log.err("-descr does not exist!");
                SystemX.exit(1);
            }

            FileInfo lHiscoredatFile = new FileInfo(lHiscoredat);
            FileInfo lHiscoredatFile2 = new FileInfo(lHiscoredat2);
            if (!FileUtil.exists(lHiscoredatFile)) {
                Log.err("-hiscoredat file does not exist!");
                SystemX.exit(1);
            }
            if (!FileUtil.exists(lHiscoredatFile2)) {
                Log.err("-hiscoredat2 file does not exist!");
                SystemX.exit(1);
            }

            try {
                IList<HiscoredatEntry> lEntries = Hiscoredat.read(lHiscoredatFile);
                IList<HiscoredatEntry> lEntries2 = Hiscoredat.read(lHiscoredatFile2);
                List<String> lGamesAdded = new List<String>();
                List<String> lGamesRemoved = new List<String>();
                List<String> lGamesModified = new List<String>();
                List<String> lGamesCloned = new List<String>();
                List<String> lGamesClonedSimple = new List<String>();

                // Removed means each game of the first file that Hiscoredat.containsGame does not
                // find in the second list.
                foreach(var lEntry in lEntries) {
                    foreach(String lGame in lEntry.getGames()) {
                        if (!Hiscoredat.containsGame(lEntries2, lGame)) {
                            ListX.add(lGamesRemoved, lGame);
                        }
                    }
                }

                foreach(var lEntry in lEntries2) {
                    foreach(String lGame in lEntry.getGames()) {
                        if (!Hiscoredat.containsGame(lEntries, lGame)) {
                            ListX.add(lGamesAdded, lGame);
                        } else {
                            String lOldLocation = Hiscoredat.getLocation(lEntries, lGame);
                            String lNewLocation = lEntry.getLocation();
                            // The comparison ignores case, so a location whose only change is
                            // letter case is not counted as modified.
                            if (!StringUtil.equalsIgnoreCase(lOldLocation, lNewLocation)) {
                                ListX.add(lGamesModified, lGame);
                            } else {
                                ListX.add(lGamesCloned, lGame);
                            }
                        }
                    }
                }

                // Moves an added game into the clone list when another game in the second file has
                // the same location. For example, new games b and c that both sit at location x
                // are each listed as cloned, even though neither existed before.
                foreach(String lGame in lGamesAdded) {
                    String lLocation = Hiscoredat.getLocation(lEntries2, lGame);
                    foreach(var lEntry in lEntries2) {
                        foreach(String lGame2 in lEntry.getGames()) {
                            String lLocation2 = lEntry.getLocation();
                            if (!StringUtil.equalsIgnoreCase(lGame2, lGame) && StringUtil.equalsIgnoreCase(lLocation2, lLocation)) {
                                // The contains check keeps each game only once, and the added
                                // count printed at the end relies on this.
                                if (!ListX.contains(lGamesClonedSimple, lGame)) {
                                    ListX.add(lGamesClonedSimple, lGame);
                                }
                                // Only stops scanning the games of the current entry; a later
                                // entry finds the game listed already.
                                break;
                            }
                        }
                    }
                }

                // Sorted so that each printed category comes out in a fixed order.
                Collections.sort<String>(lGamesAdded); //Added
                Collections.sort<String>(lGamesRemoved); //Removed
                Collections.sort<String>(lGamesModified); //Modified
                Collections.sort<String>(lGamesClonedSimple); //Cloned

                int index = 1;
                foreach(var lGame in lGamesRemoved) {
                    ConsoleX.WriteLine("game '" + lGame + "' removed (" + (index++) + "/" + ListX.size(lGamesRemoved) + ")");
                }
                index = 1;
                foreach(var lGame in lGamesClonedSimple) {
                    // Written without a line break so the support note can follow on the same
                    // line; the WriteLine below ends the line.
                    ConsoleX.Write("game '" + lGame + "' cloned (" + (index++) + "/" + ListX.size(lGamesClonedSimple) + ")");
                    if (lDescriptor != null) {
                        String lLocation = Hiscoredat.getLocation(lEntries2, lGame);

                        // Looks for another game at the same location that has <game>.xml in the
                        // descriptor directory. The break leaves only the current entry, so
                        // matches in later entries with that location add further notes.
                        foreach(var lEntry in lEntries2) {
                            String lLocation2 = lEntry.getLocation();
                            foreach(String lGame2 in lEntry.getGames()) {
                                if (!StringUtil.equalsIgnoreCase(lGame2, lGame) && StringUtil.equalsIgnoreCase(lLocation2, lLocation)) {
                                    FileInfo lDescriptorFile = new FileInfo(Path.Combine(lDescriptor, lGame2 + ".xml"));
                                    if (FileUtil.exists(lDescriptorFile)) {
                                        ConsoleX.Write(" and parent supported (" + lGame2 + ")");
                                        break;
                                    }
                                }
                            }
                        }
                    }
                    ConsoleX.WriteLine();
                }

                index = 1;
                foreach(var lGame in lGamesAdded) {
                    if (!ListX.contains(lGamesClonedSimple, lGame)) {
                        // Cloned games were taken from lGamesAdded without duplicates, so the
                        // total is the number of games printed here; 5 added with 2 cloned prints
                        // 1/3 to 3/3.
                        ConsoleX.WriteLine("game '" + lGame + "' added (" + (index++) + "/" + (ListX.size(lGamesAdded) - ListX.size(lGamesClonedSimple)) + ")");
                    }
                }
                index = 1;
                // A modified game notes support when a descriptor already exists under the game's
                // own name.
                foreach(var lGame in lGamesModified) {
                    ConsoleX.Write("game '" + lGame + "' modified (" + (index++) + "/" + ListX.size(lGamesModified) + ")");
                    if (lDescriptor != null) {
                        FileInfo lDescriptorFile = new FileInfo(Path.Combine(lDescriptor, lGame + ".xml"));
                        if (FileUtil.exists(lDescriptorFile)) {
                            ConsoleX.Write(" and previously supported");
                        }
                    }
                    ConsoleX.WriteLine();
                }
            } catch(System.IO.IOException e) {
                Log.err(ExceptionUtil.getMessage(e));
            }
        }
    }
}
