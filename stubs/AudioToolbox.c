/* Stand-in for the macOS AudioToolbox framework: the six audio-queue calls that
 * CaptureEngine/AudioToolbox.vb declares, for recording only. The input is a file of
 * interleaved 32-bit float samples named by the environment variable AUDIOTOOLBOX_INPUT; a
 * thread fills each enqueued buffer from it at the queue's sample rate, with silence after its
 * end (or throughout, when no file is named), and hands the buffer to the queue's callback.
 * Mono maps the framework's path to this library through CaptureEngine.dll.config. */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

typedef struct {
    double mSampleRate;
    uint32_t mFormatID, mFormatFlags, mBytesPerPacket, mFramesPerPacket, mBytesPerFrame,
        mChannelsPerFrame, mBitsPerChannel, mReserved;
} AudioStreamBasicDescription;

typedef struct {
    uint32_t mAudioDataBytesCapacity;
    void *mAudioData;
    uint32_t mAudioDataByteSize;
    void *mUserData;
    uint32_t mPacketDescriptionCapacity;
    void *mPacketDescriptions;
    uint32_t mPacketDescriptionCount;
} AudioQueueBuffer;

typedef void (*AudioQueueInputCallback)(void *inUserData, void *inAQ, AudioQueueBuffer *inBuffer,
    const void *inStartTime, uint32_t inNumberPacketDescriptions, const void *inPacketDescs);

#define MAX_BUFFERS 32

typedef struct {
    AudioStreamBasicDescription format;
    AudioQueueInputCallback callback;
    void *userData;
    FILE *input;
    pthread_t thread;
    int running;
    pthread_mutex_t lock;
    AudioQueueBuffer *queued[MAX_BUFFERS];
    int count;
} Queue;

int AudioQueueNewInput(const AudioStreamBasicDescription *inFormat, AudioQueueInputCallback inCallbackProc,
    void *inUserData, void *inCallbackRunLoop, void *inCallbackRunLoopMode, uint32_t inFlags, Queue **outAQ)
{
    const char *path = getenv("AUDIOTOOLBOX_INPUT");
    Queue *q;
    if (!inFormat->mBytesPerFrame || inFormat->mSampleRate <= 0 || !(q = calloc(1, sizeof *q)))
        return -50;
    q->format = *inFormat;
    q->callback = inCallbackProc;
    q->userData = inUserData;
    q->input = path && *path ? fopen(path, "rb") : NULL;
    pthread_mutex_init(&q->lock, NULL);
    *outAQ = q;
    return 0;
}

int AudioQueueAllocateBuffer(Queue *inAQ, uint32_t inBufferByteSize, AudioQueueBuffer **outBuffer)
{
    AudioQueueBuffer *b = calloc(1, sizeof *b);
    if (!b || !(b->mAudioData = malloc(inBufferByteSize)))
        return -108;
    b->mAudioDataBytesCapacity = inBufferByteSize;
    *outBuffer = b;
    return 0;
}

int AudioQueueFreeBuffer(Queue *inAQ, AudioQueueBuffer *inBuffer)
{
    free(inBuffer->mAudioData);
    free(inBuffer);
    return 0;
}

int AudioQueueEnqueueBuffer(Queue *inAQ, AudioQueueBuffer *inBuffer, uint32_t inNumPacketDescs, const void *inPacketDescs)
{
    int status = -50;
    pthread_mutex_lock(&inAQ->lock);
    if (inAQ->count < MAX_BUFFERS) {
        inAQ->queued[inAQ->count++] = inBuffer;
        status = 0;
    }
    pthread_mutex_unlock(&inAQ->lock);
    return status;
}

/* Fills the oldest enqueued buffer once its duration has passed, so input keeps real time. */
static void *Record(void *arg)
{
    Queue *q = arg;
    struct timespec due;
    clock_gettime(CLOCK_MONOTONIC, &due);
    while (q->running) {
        AudioQueueBuffer *b = NULL;
        pthread_mutex_lock(&q->lock);
        if (q->count) {
            b = q->queued[0];
            memmove(q->queued, q->queued + 1, --q->count * sizeof b);
        }
        pthread_mutex_unlock(&q->lock);
        if (!b) {
            struct timespec wait = {0, 1000000};
            nanosleep(&wait, NULL);
            clock_gettime(CLOCK_MONOTONIC, &due);
            continue;
        }
        uint32_t size = b->mAudioDataBytesCapacity / q->format.mBytesPerFrame * q->format.mBytesPerFrame;
        size_t got = q->input ? fread(b->mAudioData, 1, size, q->input) : 0;
        memset((char *)b->mAudioData + got, 0, size - got);
        b->mAudioDataByteSize = size;
        long ns = (long)(size / q->format.mBytesPerFrame / q->format.mSampleRate * 1e9);
        due.tv_nsec += ns % 1000000000;
        due.tv_sec += ns / 1000000000 + due.tv_nsec / 1000000000;
        due.tv_nsec %= 1000000000;
        clock_nanosleep(CLOCK_MONOTONIC, TIMER_ABSTIME, &due, NULL);
        q->callback(q->userData, q, b, NULL, 0, NULL);
    }
    return NULL;
}

int AudioQueueStart(Queue *inAQ, const void *inStartTime)
{
    if (inAQ->running)
        return 0;
    inAQ->running = 1;
    return pthread_create(&inAQ->thread, NULL, Record, inAQ) ? -1 : 0;
}

int AudioQueueDispose(Queue *inAQ, int inImmediate)
{
    if (inAQ->running) {
        inAQ->running = 0;
        pthread_join(inAQ->thread, NULL);
    }
    for (int i = 0; i < inAQ->count; i++)
        AudioQueueFreeBuffer(inAQ, inAQ->queued[i]);
    if (inAQ->input)
        fclose(inAQ->input);
    pthread_mutex_destroy(&inAQ->lock);
    free(inAQ);
    return 0;
}
