/* Stand-in for Windows' user32.dll (a host these machines lack), built as libuser32.so and put beside each
 * program, where Mono finds it for Lib "user32". It holds only the functions the parts declare with
 * Lib "user32". Each does nothing and answers as Windows does when the call succeeds. */
#include <stdint.h>

typedef int32_t BOOL;
typedef intptr_t HWND;

/* Window updates are not locked here: the window draws as usual. Success is nonzero. */
BOOL LockWindowUpdate(HWND hwndLock) { (void)hwndLock; return 1; }

/* The previous parent: none. */
HWND SetParent(HWND hWndChild, HWND hWndNewParent) { (void)hWndChild; (void)hWndNewParent; return 0; }

/* The message is not delivered; its result is 0. */
intptr_t SendMessageA(HWND hwnd, uint32_t msg, intptr_t wParam, intptr_t lParam)
{ (void)hwnd; (void)msg; (void)wParam; (void)lParam; return 0; }

/* No window styles are kept here. */
int32_t GetWindowLongA(HWND hwnd, int32_t nIndex) { (void)hwnd; (void)nIndex; return 0; }

/* Answers "the window was enabled before", Windows' 0. */
BOOL EnableWindow(HWND hwnd, BOOL fEnable) { (void)hwnd; (void)fEnable; return 0; }

BOOL ReleaseCapture(void) { return 1; }
BOOL HideCaret(HWND hwnd) { (void)hwnd; return 1; }
BOOL ShowCaret(HWND hwnd) { (void)hwnd; return 1; }

/* No mouse or keyboard input is waiting. */
BOOL GetInputState(void) { return 0; }
