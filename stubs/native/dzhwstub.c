/*
 * Stand-in for the Windows DLLs that the dzHW libraries call: coredll.dll (002_dzHW, Windows CE)
 * and user32.dll and kernel32.dll (003_dzHWdesktop). Windows DLLs are not to be had here, so this
 * library does the same work on what this machine has:
 * - windows are the X11 windows of the display in DISPLAY (under Xvfb), found by their WM_NAME
 *   (the title) and WM_CLASS (the class); a message is a ClientMessage sent to the window;
 * - the beep is the display's bell, ticks come from the monotonic clock;
 * - the power status is read from a power-supply folder: DZHW_POWER_SUPPLY, else
 *   /sys/class/power_supply (each supply a folder with "type" and "online" or "capacity");
 * - the device's HAL accepts only the reboot control code and records the request, a line in the
 *   file named by DZHW_HAL_LOG, else on standard error.
 * Mono loads it through the dllmap in each library's .dll.config.
 */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

/* FILE_DEVICE_HAL << 16 | FILE_ANY_ACCESS << 14 | 15 << 2 | METHOD_BUFFERED */
#define IOCTL_HAL_REBOOT ((0x101 << 16) | (0 << 14) | (15 << 2) | 0)

/* SYSTEM_POWER_STATUS as 003_dzHWdesktop declares it: four bytes, then two integers. */
typedef struct {
	unsigned char ac_line, battery_flag, battery_percent, reserved;
	int life_time, full_life_time;
} power_status;

/* SYSTEM_POWER_STATUS_EX, the Windows CE form: the same, then the backup battery's four bytes and
 * two integers. */
typedef struct {
	power_status main;
	unsigned char reserved2, backup_flag, backup_percent, reserved3;
	int backup_life_time, backup_full_life_time;
} power_status_ex;

static int x_failed;

static int ignore_x_error(Display *display, XErrorEvent *error) {
	(void)display;
	(void)error;
	x_failed = 1;
	return 0;
}

/* The display, opened once; NULL where there is none. X errors of the calls are caught, not fatal. */
static Display *display(void) {
	static Display *d;
	if (!d) {
		d = XOpenDisplay(NULL);
	}
	return d;
}

static XErrorHandler begin(void) {
	x_failed = 0;
	return XSetErrorHandler(ignore_x_error);
}

static int end(Display *d, XErrorHandler previous) {
	XSync(d, False);
	XSetErrorHandler(previous);
	return !x_failed;
}

/* 1 when the window's name and class match (NULL matches any), -1 when it is a named client
 * window that does not match, 0 when it carries neither name nor class (a frame to look into). */
static int matches(Display *d, Window w, const char *class_name, const char *title) {
	char *name = NULL;
	XClassHint hint = {NULL, NULL};
	int has_name = XFetchName(d, w, &name) && name;
	int has_class = XGetClassHint(d, w, &hint);
	int ok = (!title || (has_name && strcmp(name, title) == 0)) &&
	         (!class_name || (has_class && (strcmp(hint.res_class, class_name) == 0 ||
	                                        strcmp(hint.res_name, class_name) == 0)));
	if (name) XFree(name);
	if (hint.res_name) XFree(hint.res_name);
	if (hint.res_class) XFree(hint.res_class);
	if (!has_name && !has_class) return 0;
	return ok ? 1 : -1;
}

/* The top-level windows, topmost first; frames without name or class are looked into. */
static Window search(Display *d, Window parent, const char *class_name, const char *title) {
	Window root, up, *children = NULL, found = 0;
	unsigned int count;
	if (!XQueryTree(d, parent, &root, &up, &children, &count)) return 0;
	while (count-- > 0 && !found) {
		int m = matches(d, children[count], class_name, title);
		if (m > 0) found = children[count];
		else if (m == 0) found = search(d, children[count], class_name, title);
	}
	if (children) XFree(children);
	return found;
}

void *FindWindow(const char *class_name, const char *title) {
	Display *d = display();
	if (!d) return NULL;
	XErrorHandler previous = begin();
	Window w = search(d, DefaultRootWindow(d), class_name, title);
	end(d, previous);
	return (void *)w;
}

void *FindWindowA(const char *class_name, const char *title) {
	return FindWindow(class_name, title);
}

/* Raises a shown window and gives it the input focus; nonzero on success. */
int SetForegroundWindow(void *window) {
	Display *d = display();
	XWindowAttributes attributes;
	if (!d || !window) return 0;
	XErrorHandler previous = begin();
	int shown = XGetWindowAttributes(d, (Window)window, &attributes) && attributes.map_state == IsViewable;
	if (shown) {
		XRaiseWindow(d, (Window)window);
		XSetInputFocus(d, (Window)window, RevertToParent, CurrentTime);
	}
	return end(d, previous) && shown;
}

/* Queues the message to the window as a ClientMessage of type WM_POSTMESSAGE carrying msg,
 * wParam and lParam, without waiting for it to be handled; nonzero when it was sent. */
int PostMessage(void *window, int msg, int wparam, int lparam) {
	Display *d = display();
	XEvent event;
	if (!d || !window) return 0;
	memset(&event, 0, sizeof event);
	event.xclient.type = ClientMessage;
	event.xclient.window = (Window)window;
	event.xclient.message_type = XInternAtom(d, "WM_POSTMESSAGE", False);
	event.xclient.format = 32;
	event.xclient.data.l[0] = msg;
	event.xclient.data.l[1] = wparam;
	event.xclient.data.l[2] = lparam;
	XErrorHandler previous = begin();
	Status sent = XSendEvent(d, (Window)window, False, NoEventMask, &event);
	return end(d, previous) && sent;
}

int PostMessageA(void *window, int msg, int wparam, int lparam) {
	return PostMessage(window, msg, wparam, lparam);
}

/* Rings the display's bell, whatever the sound type; nonzero when it rang. */
int MessageBeep(int type) {
	Display *d = display();
	(void)type;
	if (!d) return 0;
	XBell(d, 0);
	XFlush(d);
	return 1;
}

/* Milliseconds since the system started, wrapping as a 32-bit count. */
unsigned int GetTickCount(void) {
	struct timespec now;
	clock_gettime(CLOCK_MONOTONIC, &now);
	return (unsigned int)(now.tv_sec * 1000ULL + now.tv_nsec / 1000000);
}

/* The number in the file name inside folder, or -1 when it cannot be read. */
static int read_number(const char *folder, const char *name) {
	char path[4096];
	int value = -1;
	snprintf(path, sizeof path, "%s/%s", folder, name);
	FILE *f = fopen(path, "r");
	if (!f) return -1;
	if (fscanf(f, "%d", &value) != 1) value = -1;
	fclose(f);
	return value;
}

/* AC line from the "Mains" supply, percent from the "Battery" one; 255 (-1 for the times) where
 * unknown. */
int GetSystemPowerStatus(power_status *status) {
	const char *root = getenv("DZHW_POWER_SUPPLY");
	char folder[4096], type[32];
	struct dirent *entry;
	DIR *dir;
	if (!root || !*root) root = "/sys/class/power_supply";
	status->ac_line = status->battery_flag = status->battery_percent = 255;
	status->reserved = 0;
	status->life_time = status->full_life_time = -1;
	if (!(dir = opendir(root))) return 1;
	while ((entry = readdir(dir))) {
		int value;
		if (entry->d_name[0] == '.') continue;
		snprintf(folder, sizeof folder, "%s/%s/type", root, entry->d_name);
		FILE *f = fopen(folder, "r");
		if (!f) continue;
		if (!fgets(type, sizeof type, f)) type[0] = 0;
		fclose(f);
		snprintf(folder, sizeof folder, "%s/%s", root, entry->d_name);
		if (strncmp(type, "Mains", 5) == 0 && (value = read_number(folder, "online")) >= 0 && value <= 1) {
			status->ac_line = (unsigned char)value;
		} else if (strncmp(type, "Battery", 7) == 0 && (value = read_number(folder, "capacity")) >= 0 && value <= 100) {
			status->battery_percent = (unsigned char)value;
		}
	}
	closedir(dir);
	return 1;
}

/* The Windows CE form, the whole record with the backup battery unknown; the second argument
 * (fUpdate) makes no difference here. */
int GetSystemPowerStatusEx(power_status_ex *status, int update) {
	(void)update;
	status->reserved2 = status->reserved3 = 0;
	status->backup_flag = status->backup_percent = 255;
	status->backup_life_time = status->backup_full_life_time = -1;
	return GetSystemPowerStatus(&status->main);
}

/* The device's HAL: only the reboot request is accepted, and recorded; any other code fails. */
int KernelIoControl(int code, void *in, int in_size, void *out, int out_size, int *returned) {
	const char *log = getenv("DZHW_HAL_LOG");
	FILE *f;
	(void)in;
	(void)in_size;
	(void)out;
	(void)out_size;
	if (code != IOCTL_HAL_REBOOT) return 0;
	f = log && *log ? fopen(log, "a") : NULL;
	fprintf(f ? f : stderr, "KernelIoControl: reboot requested (0x%08X)\n", (unsigned int)code);
	if (f) fclose(f);
	if (returned) *returned = 0;
	return 1;
}
