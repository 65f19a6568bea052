/* Stand-in for the table backglass program, which can't be had here. It logs the arguments it
 * was started with (the table and its ROM) to b2s-stub.log in its working folder, then stays up
 * until it is killed. It is a native program so that its process name is its file name, as the
 * launcher expects when it ends it:
 *   cc B2SBackglassServerEXE.c -o <table folder>/B2SBackglassServerEXE.exe */
#include <stdio.h>
#include <unistd.h>

int main(int argc, char **argv)
{
    FILE *log = fopen("b2s-stub.log", "a");
    fputs("Backglass", log);
    for (int i = 1; i < argc; i++)
        fprintf(log, " \"%s\"", argv[i]);
    fputs("\n", log);
    fclose(log);
    for (;;)
        pause();
}
