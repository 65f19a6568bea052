/*
 * Command-line check that loads a hiscore.dat file. It takes the path from -hs or -hiscoredat, and
 * it logs and calls SystemX.exit(1) when the option is absent or the file does not exist. It then
 * passes the file to Hiscoredat.read with true and prints progress around that call; an
 * IOException is logged rather than rethrown.
 */
using System;
using System.IO;
using hi2txt.wellano.hi2txt;
using hi2txt.wellano.hi2txt.model;
using hi2txt.wellano.hi2txtu;
using hi2txt.java.io;
using hi2txt.langx.io;
using hi2txt.langx.util;

namespace hi2txt.wellano.hi2txtu {
    public class CmdCheck {
        public static void main(String[] args) {
            String lHiscoredat = null;

            // Scanning starts at index 1, so args[0] is never read as an option; unknown options
            // are logged and skipped.
            for (int i = 1; i < args.Length; i++) {
                switch(args[i]) {
                case "-hs":
                case "-hiscoredat":
                    i++;
                    lHiscoredat = args[i];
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

            FileInfo lHiscoredatFile = new FileInfo(lHiscoredat);
            if (!FileUtil.exists(lHiscoredatFile)) {
                Log.err("-hiscoredat file does not exist!");
                SystemX.exit(1);
            }

            try {
                ConsoleX.WriteLine("Reading hiscore.dat...");
                Hiscoredat.read(lHiscoredatFile, true);
                ConsoleX.WriteLine("Reading hiscore.dat: done");
            } catch(System.IO.IOException e) {
                Log.err(ExceptionUtil.getMessage(e));
            }
        }
    }
}
