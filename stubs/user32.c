/* Stand-in for user32.dll's ShowCursor on this machine (Mono loads libuser32.so beside Spel.exe):
   keeps Windows' display counter and returns it; hides nothing. */
static int count = 0;

int ShowCursor(int show)
{
    return show ? ++count : --count;
}
