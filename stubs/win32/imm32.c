/* Stand-in for the Win32 DLL imm32 under Mono, built as libimm32.so beside NorveRa.exe.
 * No input method editor is attached to any window, so there is no input context and the
 * IME is never open (MainForm.UpdateImeStatusColor shows it closed). */
#include <stdint.h>

intptr_t ImmGetContext(intptr_t hwnd) { return 0; }

int ImmGetOpenStatus(intptr_t input_context) { return 0; }

int ImmReleaseContext(intptr_t hwnd, intptr_t input_context) { return 1; }
