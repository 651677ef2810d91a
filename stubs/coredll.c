/* Stand-in for the phone's system library coredll (Windows Mobile), built as libcoredll.so
 * beside GClippers.exe so that Mono answers its DllImport and Declare calls. Only the functions
 * that the program runs: events and message queues for PowerStuff's thread, device power states,
 * and the notification LEDs (one of them is the vibrator), whose changes go to stderr.
 * No power notification ever arrives here. */
#include <pthread.h>
#include <stdio.h>
#include <string.h>
#include <time.h>

#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 0x102
#define WAIT_FAILED -1
#define EVENT_SET 3
#define NLED_SETTINGS_INFO_ID 2
#define D4 4
#define MAX_OBJECTS 64
#define MAX_LEDS 16

/* Handle n names objects[n - 1]: an event, or a message queue, which is never signalled. */
static struct { int used, manual_reset, set; char queue_name[64]; } objects[MAX_OBJECTS];
static struct { char name[32]; int state; } devices[MAX_OBJECTS];
static int led_status[MAX_LEDS];
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t changed = PTHREAD_COND_INITIALIZER;

static int new_object(int manual_reset, int set, const char *queue_name)
{
    int i;
    for (i = 0; i < MAX_OBJECTS && objects[i].used; i++)
        if (queue_name && strcmp(objects[i].queue_name, queue_name) == 0)
            return i + 1;
    if (i == MAX_OBJECTS)
        return 0;
    objects[i].used = 1;
    objects[i].manual_reset = manual_reset;
    objects[i].set = set;
    snprintf(objects[i].queue_name, sizeof objects[i].queue_name, "%s", queue_name ? queue_name : "");
    return i + 1;
}

int PowerPolicyNotify(int message, int data) { return 1; }

int CreateEvent(int reserved, int manual_reset, int initial_state, const char *name)
{
    pthread_mutex_lock(&lock);
    int handle = new_object(manual_reset, initial_state, NULL);
    pthread_mutex_unlock(&lock);
    return handle;
}

int EventModify(int handle, int function)
{
    if (handle < 1 || handle > MAX_OBJECTS)
        return 0;
    pthread_mutex_lock(&lock);
    objects[handle - 1].set = function == EVENT_SET;
    pthread_cond_broadcast(&changed);
    pthread_mutex_unlock(&lock);
    return 1;
}

int WaitForSingleObject(int handle, int milliseconds)
{
    struct timespec until;
    int result = WAIT_TIMEOUT;
    if (handle < 1 || handle > MAX_OBJECTS)
        return WAIT_FAILED;
    clock_gettime(CLOCK_REALTIME, &until);
    until.tv_sec += milliseconds / 1000;
    until.tv_nsec += (long)(milliseconds % 1000) * 1000000;
    if (until.tv_nsec >= 1000000000) {
        until.tv_sec++;
        until.tv_nsec -= 1000000000;
    }
    pthread_mutex_lock(&lock);
    while (!objects[handle - 1].set) {
        if (milliseconds == -1)
            pthread_cond_wait(&changed, &lock);
        else if (pthread_cond_timedwait(&changed, &lock, &until) != 0)
            break;
    }
    if (objects[handle - 1].set) {
        result = WAIT_OBJECT_0;
        if (!objects[handle - 1].manual_reset)
            objects[handle - 1].set = 0;
    }
    pthread_mutex_unlock(&lock);
    return result;
}

int CreateMsgQueue(const char *name, void *options)
{
    pthread_mutex_lock(&lock);
    int handle = new_object(1, 0, name);
    pthread_mutex_unlock(&lock);
    return handle;
}

int RequestPowerNotifications(int queue, int flags) { return queue; }

int ReadMsgQueue(int queue, void *buffer, int size, int *read, int milliseconds, int *flags)
{
    WaitForSingleObject(queue, milliseconds);
    *read = 0;
    return 0;
}

static int device_index(const char *name)
{
    int i;
    for (i = 0; i < MAX_OBJECTS && devices[i].name[0]; i++)
        if (strcmp(devices[i].name, name) == 0)
            return i;
    if (i < MAX_OBJECTS) {
        snprintf(devices[i].name, sizeof devices[i].name, "%s", name);
        devices[i].state = D4;
    }
    return i;
}

int GetDevicePower(const char *device, int flags, int *state)
{
    pthread_mutex_lock(&lock);
    int i = device_index(device);
    *state = i < MAX_OBJECTS ? devices[i].state : D4;
    pthread_mutex_unlock(&lock);
    return 0;
}

int SetDevicePower(const char *device, int flags, int state)
{
    pthread_mutex_lock(&lock);
    int i = device_index(device);
    if (i < MAX_OBJECTS)
        devices[i].state = state;
    pthread_mutex_unlock(&lock);
    return i < MAX_OBJECTS ? 0 : 1;
}

/* info points at an NLED_SETTINGS_INFO: LedNum, OffOnBlink (0 off, 1 on, 2 blink), then times. */
int NLedSetDevice(int device_id, const int *info)
{
    if (device_id != NLED_SETTINGS_INFO_ID || info[0] < 0 || info[0] >= MAX_LEDS)
        return 0;
    pthread_mutex_lock(&lock);
    if (led_status[info[0]] != info[1])
        fprintf(stderr, "LED %d %s\n", info[0], info[1] == 0 ? "off" : info[1] == 1 ? "on" : "blink");
    led_status[info[0]] = info[1];
    pthread_mutex_unlock(&lock);
    return 1;
}
