/* Stand-in for user32.dll's SendMessageW, which Mono cannot load on Linux.
 * Extended_RichTextBox uses it to read and set a rich edit box's scroll position
 * (EM_GETSCROLLPOS, EM_SETSCROLLPOS). Here it does nothing and answers 0, so the sniffer's
 * log runs and the scroll sync between its two views does nothing. */
int SendMessageW(void *hWnd, int msg, int wParam, void *lParam)
{
    (void)hWnd; (void)msg; (void)wParam; (void)lParam;
    return 0;
}
