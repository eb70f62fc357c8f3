// Stand-in for the maker's separate configuration tool that Options -> Settings starts from the
// program folder: it changes nothing and exits at once.
static class Program
{
    static int Main()
    {
        return 0;
    }
}
